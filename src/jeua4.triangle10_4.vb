' Handles the mouse release on the triangle10_4 piece of the jeua4 board: button value 2 swaps it
' for triangle10_5, and any other release tries to snap it against an already placed odd-numbered
' triangle in Panel1. Three placements are tried in a fixed order: next to the right edge of a
' placed piece, next to its left edge, then below it. Each accepted snap then checks up to two
' more edges against neighbouring pieces. Edge matching relies on couleur_triangle and chiffrage,
' which are called after setting the shared fields couleur1 and chiffre and before couleur,
' chiffred, chiffreg or chiffreb are read. A successful placement opens a calculseul form with one
' operation row per matched edge, pairing each neighbour value with this piece's own values 7, 3
' and 2, and increments the placement counter; a rejected drop sends the piece back to
' triangle10_1's position.
Imports AxTransPicture

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The whole placement decision is made here on release. Positions are compared in pixels on a
    ''' grid of 30 horizontally and 53 vertically between neighbouring slots. The first stage that
    ''' snaps the piece wins, because each later stage runs only while the flags of the earlier
    ''' stages are still 0.
    ''' </summary>
    Private Sub triangle10_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_4.MouseUpEvent
        ' Button 2 hides this piece and shows triangle10_5 in its place, brought to the front so
        ' other controls don't cover it. The handler stops here, so that click does no snapping,
        ' opens no form and does not update the counter.
        If e.button = 2 Then
            triangle10_4.Visible = False
            triangle10_5.Visible = True
            triangle10_5.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for button 1; other buttons leave it as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are fields shared with the rest of the form, so they are zeroed on
        ' every release. Otherwise a 1 left over from an earlier drop would skip a stage or add an
        ' operation row that this drop never matched. trgN marks that stage N snapped the piece;
        ' trdN and trhN mark that stage's second and third edge matches.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own edge values: 7 on the g side, 3 on the d side and 2 on the h side. Each
        ' matched neighbour value is paired with the one facing it: a neighbour's d value meets 7,
        ' its g value meets 3, and its b value meets 2.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 2

        ' Stage 1 looks for a placed odd-numbered triangle (suffix 1, 3 or 5, rows 1 to 61) so
        ' that this piece can sit 30 px to its right.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Panel1.Controls is scanned once per candidate name, so this stage checks up to
                ' 183 names against every control in the panel; a name with no matching control
                ' simply finds nothing.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count, which is the mark this handler gives a
                        ' placed piece. The drop must also be higher than socle1's top by at least
                        ' the height of triangle1_1.
                        If ctrl.Enabled = False And triangle10_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' "triangle5_3" gives the key "coul5_3d". couleur is tested right
                            ' after couleur_triangle runs, so that call must leave couleur
                            ' matching this key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is ±10 px on both axes around the slot 30 px right
                            ' of ctrl. Example: ctrl at Left 100, Top 200 and the piece dropped at
                            ' Left 135, Top 195 gives 135 - 130 = 5 and -5, both in range, so the
                            ' piece snaps to Left 130, Top 200.
                            If triangle10_4.Top - ctrl.Top <= 10 And triangle10_4.Top - ctrl.Top >= -10 And triangle10_4.Left - (ctrl.Left + 30) <= 10 And triangle10_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 3 or 4 accepts a neighbour on this side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre set to the same key, and
                                    ' its result is read from chiffred and kept in chiffre2d for
                                    ' the first operation row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle10_4.Top = ctrl.Top
                                    triangle10_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same mark the
                                    ' searches here look for on other pieces.
                                    triangle10_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle10_1's
                                    ' Top and Left, the return position used throughout this
                                    ' handler, and the handler ends without opening a form or
                                    ' counting.
                                    triangle10_4.Top = triangle10_1.Top
                                    triangle10_4.Left = triangle10_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The second edge in stage 1 is a placed odd-numbered piece exactly 30 px to the right at
        ' the same Top. Exact equality is used instead of the ±10 window because this piece now
        ' sits on the snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key suffix flips here: the neighbour on the right is asked
                                ' for its g side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' A match with couleur 2 or 4 stores the neighbour's g value in
                                ' chiffre3g for the second row. Any other couleur undoes the snap,
                                ' re-enables the piece and exits, so the piece is not left snapped
                                ' next to a mismatching neighbour.
                                If triangle10_4.Left + 30 = ctrl2.Left And triangle10_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        ' Enabled goes back to True because the snap above had set
                                        ' it to False.
                                        triangle10_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third edge in stage 1 is a placed odd-numbered piece exactly 53 px above with the
        ' same Left. Its b key must give couleur 1 or 4, and its value becomes chiffre4b for the
        ' third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle10_4.Top - 53 = ctrl3.Top And triangle10_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        triangle10_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check undoes the drop if any placed even-numbered triangle (suffix 2, 4 or
        ' 6) sits at exactly this position. The name test skips triangle10_4 itself, whose name is
        ' in this range and which may now be disabled at that very spot. The loop runs even when
        ' stage 1 did not snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle10_4.Top = ctrl4.Top And triangle10_4.Left = ctrl4.Left And ctrl4.Name <> "triangle10_4" Then
                                triangle10_4.Enabled = True
                                triangle10_4.Top = triangle10_1.Top
                                triangle10_4.Left = triangle10_1.Left
                                triangle10_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' A new calculseul form is created and shown for every successful stage-1 drop, and its
        ' fields are filled after Show.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation values 1 to 4 select the sign written: +, -, x and :. For any other value
            ' this row's operands and sign stay as the form set them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. On a tie the else branch puts this
                ' piece's own value first, so 7 and 7 gives 7 - 7.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' The order for multiplication is random. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2; for example, Rnd 0.73 gives Int(2.46) = 2, and the
                ' piece's own value goes first. Randomize reseeds from the system timer before
                ' each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"

            End If


            ' The second row pairs the right neighbour's g value with this piece's d value, 3,
            ' using the same ordering rules for each operation.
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

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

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

            ' The third row pairs the upper neighbour's b value with this piece's h value, 2.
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

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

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

            ' A row with no matched neighbour shows "/" in both operands and in its result, and
            ' its result field is disabled.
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

            ' The total is blanked and disabled only when neither extra row exists, so a form with
            ' a single row has no total to fill.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of each present row get nombrechiffre
            ' followed by " x". m1 and m2 belong to the first row, which always exists at this
            ' point, while m3 to m6 follow the row flags.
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


        ' Stage 2 runs only when stage 1 did not snap. It uses the same search, but the slot is 30
        ' px left of the placed piece, and that piece's g key must give couleur 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: for ctrl at Left 100 the slot is Left 70, so a drop at
                                ' Left 62 gives -8 and snaps, while Left 59 gives -11 and does
                                ' not.
                                If triangle10_4.Top - ctrl.Top <= 10 And triangle10_4.Top - ctrl.Top >= -10 And triangle10_4.Left - (ctrl.Left - 30) <= 10 And triangle10_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle10_4.Top = ctrl.Top
                                        triangle10_4.Left = ctrl.Left - 30
                                        triangle10_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this stage; this handler
                                        ' neither reads nor resets it.
                                        gauche = 1
                                    Else

                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second edge in stage 2 is a piece exactly 30 px to the left whose d key gives
            ' couleur 3 or 4. Its value goes to chiffre3d and is later paired with this piece's g
            ' value, 7.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle10_4.Left - 30 = ctrl2.Left And triangle10_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third edge in stage 2 uses the same upper check as stage 1 and stores into
            ' chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle10_4.Top - 53 = ctrl3.Top And triangle10_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap check is repeated because the piece may now sit at a different position
            ' than after stage 1.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_4.Top = ctrl4.Top And triangle10_4.Left = ctrl4.Left And ctrl4.Name <> "triangle10_4" Then
                                    triangle10_4.Enabled = True
                                    triangle10_4.Top = triangle10_1.Top
                                    triangle10_4.Left = triangle10_1.Left
                                    triangle10_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the stage-2 form, row 1 pairs the snapped-to piece's g value with this piece's d
            ' value, 3. Row 2 pairs the left neighbour's d value with 7, and row 3 pairs the upper
            ' neighbour's b value with 2. The ordering and blanking rules match the stage-1 form.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)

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
                        mul = Int((2 * Rnd()) + 1)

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

                        Randomize()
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

                ' Missing rows are blanked the same way as in the stage-1 form.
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
                ' The labels get the same nombrechiffre prefix, again only on rows that exist.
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


        ' Stage 3 runs only if neither side placement happened. The piece snaps 53 px below a
        ' placed odd-numbered piece with the same Left, and that piece's b key must give couleur 1
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: for ctrl at Top 200 the slot is Top 253. A drop at Top
                                ' 260 and Left ctrl.Left + 4 gives 7 and 4, both within ±10, so
                                ' the piece snaps to Top 253 and ctrl's Left.
                                If triangle10_4.Top - ctrl.Top - 53 <= 10 And triangle10_4.Top - ctrl.Top - 53 >= -10 And triangle10_4.Left - ctrl.Left <= 10 And triangle10_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle10_4.Top = ctrl.Top + 53
                                        triangle10_4.Left = ctrl.Left
                                        triangle10_4.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second edge in stage 3 is a piece exactly 30 px to the left, using its d key
            ' with couleur 3 or 4. This gives chiffre3d, which is paired with this piece's g
            ' value, 7.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle10_4.Left - 30 = ctrl2.Left And triangle10_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The third edge in stage 3 looks to the right instead of above: a piece 30 px to the
            ' right, using its g key with couleur 2 or 4. This gives chiffre4g, which is paired
            ' with this piece's d value, 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle10_4.Left + 30 = ctrl3.Left And triangle10_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for the stage-3 position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_4.Top = ctrl4.Top And triangle10_4.Left = ctrl4.Left And ctrl4.Name <> "triangle10_4" Then
                                    triangle10_4.Enabled = True
                                    triangle10_4.Top = triangle10_1.Top
                                    triangle10_4.Left = triangle10_1.Left
                                    triangle10_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the stage-3 form, row 1 pairs the upper piece's b value with this piece's h
            ' value, 2. Row 2 pairs the left neighbour's d value with 7, and row 3 pairs the right
            ' neighbour's g value with 3.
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

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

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

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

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

                ' Missing rows are blanked the same way as in the other two forms.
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

        ' No stage snapped the piece, so it is sent back to triangle10_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle10_4.Top = triangle10_1.Top
            triangle10_4.Left = triangle10_1.Left

        End If

        ' Counts one placement per accepted drop and shows the new total in compteur. Rejected
        ' drops leave earlier through Exit Sub and never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
