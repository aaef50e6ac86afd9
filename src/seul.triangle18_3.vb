' Handles the release of a dragged triangle piece on a board panel: a right-button release swaps
' it for the piece triangle18_4, while any other release tries to snap it next to a piece already
' placed. Placement is tried in three stages, in order: to the right of a placed piece, then to
' its left, then above it. A later stage runs only if no earlier stage snapped. Each stage scans
' Panel1.Controls by generated names, checks the shared couleur value read after
' couleur_triangle() for the touched edge, stores edge values taken from chiffrage() in form-level
' fields, and marks the piece as placed by disabling it. A successful stage opens a new calculseul
' form with up to three arithmetic rows built from those values and this piece's own values; a
' rejected or unplaced drop moves the piece back to triangle18_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button is 1 for the left button and 2 for the right; any other button value skips both
    ''' branches and still runs the full placement logic.
    ''' </summary>
    Private Sub triangle18_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_3.MouseUpEvent

        ' The right button swaps to triangle18_4. A right release does not fall through to the
        ' placement checks below.
        If e.button = 2 Then 'clique droit
            triangle18_3.Visible = False
            triangle18_4.Visible = True
            triangle18_4.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; a release of another non-right button leaves the
        ' flag as it was but still goes through placement.
        If e.button = 1 Then 'clique gauche
            _mouseDown = False
        End If

        ' These flags are form fields that keep their values between drops, so they must be
        ' cleared first. trg1, trg2 and trg3 record which stage snapped the piece, and the trd and
        ' trh flags record whether a second or third neighbour was found and so whether
        ' calculation rows 2 and 3 are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this piece that act as the second operand of each row: chiffre1g is
        ' paired with a neighbour's d value, chiffre1d with a g value, and chiffre1b with an h
        ' value.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1b = 9

        ' Stage 1 builds every name from triangle1_2 to triangle61_6 with an even second number
        ' and looks each one up by scanning all of Panel1's controls, so a name with no matching
        ' control is simply skipped.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece, because this handler
                        ' disables a piece when it snaps. The Top test ignores pieces whose Top is
                        ' at or below socle1.Top minus one triangle1_1 height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' "triangle5_2" gives "coul5_2d". The length 12 only has to cover the
                            ' longest suffix. The test below reads couleur, so couleur_triangle()
                            ' must run after couleur1 is built.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Snap window: both offsets must lie within ±10 pixels of the slot 30
                            ' pixels right of ctrl. For example, with ctrl at Left 100, Top 200
                            ' and the piece at Left 137, Top 195, the offsets are 137 − 130 = 7
                            ' and 195 − 200 = −5, so the piece snaps to Left 130, Top 200.
                            If triangle18_3.Top - ctrl.Top <= 10 And triangle18_3.Top - ctrl.Top >= -10 And triangle18_3.Left - (ctrl.Left + 30) <= 10 And triangle18_3.Left - (ctrl.Left + 30) >= -10 Then


                                ' Against a placed piece's d edge, a couleur of 1 or 4 is
                                ' accepted. The value 4 is in the accepted set for every edge this
                                ' handler checks.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage() works from the name in chiffre, and the d-edge
                                    ' value is then read from chiffred. Disabling the piece marks
                                    ' it as placed for later scans that require Enabled = False.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle18_3.Top = ctrl.Top
                                    triangle18_3.Left = ctrl.Left + 30
                                    triangle18_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A couleur mismatch sends the piece back to triangle18_2's
                                    ' spot and leaves at once, so no counter change happens and no
                                    ' calculation form opens.
                                    triangle18_3.Top = triangle18_2.Top
                                    triangle18_3.Left = triangle18_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next

            Next


        Next a

        ' This looks for a second neighbour on the far side, but only once stage 1 has snapped.
        ' Exact equality is used here instead of a tolerance, because after the snap the piece
        ' sits on the anchor's grid.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' Unlike the snap scan, this scan applies no socle1 height filter;
                                ' any disabled piece can be a neighbour.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' For example, with the piece snapped to Left 130, Top 200, a
                                ' neighbour counts only if it is at exactly Left 160, Top 200, and
                                ' its g edge is the one checked.
                                If triangle18_3.Left + 30 = ctrl2.Left And triangle18_3.Top = ctrl2.Top Then


                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Storing chiffre3g and setting trd1 turns on row 2 of the
                                        ' calculation form.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' On a mismatch the piece is re-enabled as well as moved
                                        ' back, which undoes the snap that disabled it above.
                                        triangle18_3.Top = triangle18_2.Top
                                        triangle18_3.Left = triangle18_2.Left
                                        triangle18_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' This looks for a piece directly below: the same Left and exactly 53 pixels lower. With
        ' the piece at Top 200, a match must sit at Top 253. That piece's h edge is checked.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle18_3.Top + 53 = ctrl3.Top And triangle18_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The value goes into chiffre4h, which is the same field
                                        ' stage 2 writes, and trh1 turns on row 3.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        triangle18_3.Top = triangle18_2.Top
                                        triangle18_3.Left = triangle18_2.Left
                                        triangle18_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Overlap check over the odd-numbered names (triangleN_1, _3 and _5). Any disabled one
        ' sitting at exactly this piece's position undoes the drop. The name test stops the piece
        ' from matching itself. It runs even when nothing snapped, so an exact overlap at the drop
        ' point also sends the piece back.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle18_3.Top = ctrl4.Top And triangle18_3.Left = ctrl4.Left And ctrl4.Name <> "triangle18_3" Then

                                ' Undo: re-enable the piece and return it to triangle18_2's spot.
                                ' Leaving here skips the calculation form and the counter.
                                triangle18_3.Enabled = True
                                triangle18_3.Top = triangle18_2.Top
                                triangle18_3.Left = triangle18_2.Left
                                triangle18_3.Enabled = True

                                Exit Sub


                            End If
                        End If
                    End If

                Next
            Next

        Next h

        ' Each successful drop creates a new calculseul form. Timer2 is started and valide is set
        ' to "1" before the rows are filled.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()

            Timer2.Enabled = True

            valide.Text = "1"

            ' The value of operation picks the sign: 1 is +, 2 is −, 3 is x and 4 is :. Row 1
            ' pairs the neighbour's d value with this piece's g value, so chiffre2d = 5 gives "5 +
            ' 9".
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"


            ElseIf operation = 2 Then

                ' For subtraction, the operand that compares greater goes first, so 5 and 9 appear
                ' as "9 − 5".
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else

                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. Either operand order is picked about half the time. Randomize reseeds from
                ' the system timer.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then

                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same ordering, so 3 and 9 appear as "9 : 3".
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else

                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = ":"

            End If

            ' Row 2 exists only if the far-side neighbour was found. It pairs that neighbour's g
            ' value, chiffre3g, with this piece's chiffre1d of 3.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d

                    Else

                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g

                    End If

                    calcul1.signe2.Text = "-"


                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g

                    End If

                    calcul1.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d

                    Else

                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g

                    End If

                    calcul1.signe2.Text = ":"

                End If
            End If

            ' Row 3 pairs the h value of the piece below, chiffre4h, with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then

                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b

                    Else

                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h

                    End If

                    calcul1.signe3.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h

                    End If

                    calcul1.signe3.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b

                    Else

                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h

                    End If

                    calcul1.signe3.Text = ":"

                End If

            End If

            ' A row with no neighbour shows "/" in its operands and answer box, and the answer box
            ' is disabled so nothing can be typed there.
            If trd1 = 0 Then

                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then

                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False

            End If

            ' The total is blanked only when both extra rows are unused, that is, when the drop
            ' touched just one piece.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row is prefixed with
            ' nombrechiffre followed by " x". Rows left as "/" get no prefix.
            If chiffremultiple = 1 Then

                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If


        ' Stage 2 runs only if stage 1 did not snap. It tries the slot 30 pixels left of a placed
        ' piece and checks that piece's g edge.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' For example, with ctrl at Left 100, Top 200 and the piece at
                                ' Left 75, Top 204, the offsets are 75 − 70 = 5 and 204 − 200 = 4,
                                ' so the piece snaps to Left 70, Top 200.
                                If triangle18_3.Top - ctrl.Top <= 10 And triangle18_3.Top - ctrl.Top >= -10 And triangle18_3.Left - (ctrl.Left - 30) <= 10 And triangle18_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle18_3.Top = ctrl.Top
                                        triangle18_3.Left = ctrl.Left - 30
                                        triangle18_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path of the handler.
                                        gauche = 1
                                    Else
                                        triangle18_3.Top = triangle18_2.Top
                                        triangle18_3.Left = triangle18_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next


                Next

            Next

            ' In stage 2 the far side is to the left: a piece at exactly Left − 30 on the same
            ' Top. Its d edge must be 1 or 4, and its value is stored in chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle18_3.Left - 30 = ctrl2.Left And triangle18_3.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle18_3.Top = triangle18_2.Top
                                            triangle18_3.Left = triangle18_2.Left
                                            triangle18_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next


                    Next

                Next

            End If

            ' This is the same check for a piece directly below as in stage 1, 53 pixels lower,
            ' writing chiffre4h and setting trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle18_3.Top + 53 = ctrl3.Top And triangle18_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle18_3.Top = triangle18_2.Top
                                            triangle18_3.Left = triangle18_2.Left
                                            triangle18_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next

                    Next

                Next

            End If

            ' Same overlap check as in stage 1: an exact position match with a disabled
            ' odd-numbered piece other than this one undoes the drop.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle18_3.Top = ctrl4.Top And triangle18_3.Left = ctrl4.Left And ctrl4.Name <> "triangle18_3" Then

                                    triangle18_3.Enabled = True
                                    triangle18_3.Top = triangle18_2.Top
                                    triangle18_3.Left = triangle18_2.Left
                                    triangle18_3.Enabled = True

                                    Exit Sub


                                End If

                            End If

                        End If

                    Next

                Next

            Next h

            ' Row 1 pairs the anchor's g value, chiffre2g, with chiffre1d of 3. With operation 2
            ' and chiffre2g = 7, it shows "7 − 3".
            If trg2 = 1 Then

                Dim calcul2 As New calculseul
                calcul2.Show()

                Timer2.Enabled = True

                valide.Text = "1"

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g


                    End If

                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If

                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g


                    End If

                    calcul2.signe1.Text = ":"

                End If

                ' Row 2 pairs the left neighbour's d value, chiffre3d, with chiffre1g of 9, using
                ' the same sign and ordering rules as row 1.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else

                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If

                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If

                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else

                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If

                        calcul2.signe2.Text = ":"

                    End If

                End If

                ' Row 3 pairs chiffre4h from the piece below with chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then

                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b

                        Else

                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h

                        End If

                        calcul2.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h

                        End If

                        calcul2.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b

                        Else

                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h

                        End If

                        calcul2.signe3.Text = ":"

                    End If

                End If

                ' Unused rows are blanked with "/" and their answer boxes disabled, the same as
                ' for the stage-1 form.
                If trd2 = 0 Then

                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then

                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The nombrechiffre prefixes are applied only to the rows this drop filled.
                If chiffremultiple = 1 Then

                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If

        End If

        ' Stage 3 runs only if neither side snapped. It places the piece 53 pixels above a placed
        ' piece and checks that piece's h edge. For example, with ctrl at Top 200, Left 100 and
        ' the piece at Top 150, Left 96, the offsets are 150 − 200 + 53 = 3 and −4, so the piece
        ' snaps to Top 147, Left 100.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle18_3.Top - ctrl.Top + 53 <= 10 And triangle18_3.Top - ctrl.Top + 53 >= -10 And triangle18_3.Left - ctrl.Left <= 10 And triangle18_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's h value becomes chiffre2h, the first
                                        ' operand of row 1 in this stage.
                                        chiffre2h = chiffreh
                                        triangle18_3.Top = ctrl.Top - 53
                                        triangle18_3.Left = ctrl.Left
                                        triangle18_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle18_3.Top = triangle18_2.Top
                                        triangle18_3.Left = triangle18_2.Left
                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' After a vertical snap, side neighbours are looked up. This first scan finds a piece
            ' exactly 30 pixels to the left and checks its d edge, storing chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle18_3.Left - 30 = ctrl2.Left And triangle18_3.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle18_3.Top = triangle18_2.Top
                                            triangle18_3.Left = triangle18_2.Left
                                            triangle18_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next


                    Next

                Next

            End If

            ' This second scan finds a piece exactly 30 pixels to the right and checks its g edge.
            ' A match also sets trd3, so a neighbour on either side turns on row 2.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If triangle18_3.Left + 30 = ctrl3.Left And triangle18_3.Top = ctrl3.Top Then


                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            ' A mismatch on either side undoes the vertical snap,
                                            ' re-enabling the piece and returning it to
                                            ' triangle18_2's spot.
                                            triangle18_3.Top = triangle18_2.Top
                                            triangle18_3.Left = triangle18_2.Left
                                            triangle18_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If


                        Next

                    Next

                Next

            End If

            ' Same overlap check as in the other stages, run after the side scans.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle18_3.Top = ctrl4.Top And triangle18_3.Left = ctrl4.Left And ctrl4.Name <> "triangle18_3" Then

                                    triangle18_3.Enabled = True
                                    triangle18_3.Top = triangle18_2.Top
                                    triangle18_3.Left = triangle18_2.Left
                                    triangle18_3.Enabled = True

                                    Exit Sub


                                End If

                            End If
                        End If

                    Next

                Next

            Next h


            ' Row 1 pairs the anchor's h value, chiffre2h, with chiffre1b of 9. With operation 1
            ' and chiffre2h = 4, it shows "4 + 9".
            If trg3 = 1 Then

                Dim calcul3 As New calculseul
                calcul3.Show()

                Timer2.Enabled = True

                valide.Text = "1"

                If operation = 1 Then

                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else

                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If

                    calcul3.signe1.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If

                    calcul3.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else

                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If

                    calcul3.signe1.Text = ":"

                End If

                ' Row 2 uses chiffre3d with chiffre1g, under the same sign and ordering rules.
                If trd3 = 1 Then

                    If operation = 1 Then

                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else

                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If

                        calcul3.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If

                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else

                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If

                        calcul3.signe2.Text = ":"

                    End If

                End If

                ' Row 3 is filled only when trh3 is 1.
                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b

                        Else

                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h

                        End If

                        calcul3.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h

                        End If

                        calcul3.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b

                        Else

                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h

                        End If

                        calcul3.signe3.Text = ":"

                    End If

                End If

                ' Blanking and disabling of unused rows follows the same rule as in the other two
                ' stages.
                If trd3 = 0 Then

                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then

                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' When chiffremultiple is 1, the prefixes go on row 1 and on whichever extra rows
                ' were filled.
                If chiffremultiple = 1 Then

                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If

        ' The counter goes up once per successful drop, whichever stage placed the piece. Drops
        ' undone through the early returns above never reach this point, so they are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1 'compteur
            compteur.Text = compteurtriangle

        End If
        'retour a la position normal
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' This is reached when no stage snapped, for example after a drop far from every
            ' placed piece or a release of a button other than the right one.
            triangle18_3.Top = triangle18_2.Top
            triangle18_3.Left = triangle18_2.Left

        End If


    End Sub

End Class
