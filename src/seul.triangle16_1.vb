' Handles the release of tile triangle16_1 on the seul form: it tries to snap the tile beside an
' already placed tile and, if that works, opens a calculseul form with the sums its touching sides
' make. Three placement passes run in a fixed order, and each runs only if the earlier ones found
' no anchor: 30 to the right of a placed tile, then 30 to its left, then 53 above it. Each pass
' checks a side colour by setting couleur1, calling couleur_triangle and reading couleur. It reads
' the side number by setting chiffre, calling chiffrage and reading chiffred, chiffreg or
' chiffreh. It then looks for further exactly touching sides and for a tile already on the same
' spot. The tr* flags, the chiffre* fields and the shared operation, chiffremultiple and
' nombrechiffre fields decide what the calculseul form shows, and any rejection sends the tile
' back to triangle16_2's spot.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle16_1 and returns nothing. Its results are the
    ''' tile's new Top, Left and Enabled, the tr* and chiffre* fields, an optional calculseul form
    ''' and the compteur counter.
    ''' </summary>
    Private Sub triangle16_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_1.MouseUpEvent
        ' One form variable per placement pass. At most one of them is created per release,
        ' because each later pass runs only when the earlier flags stayed 0.
        Dim calcul, calcul2, calcul3 As calculseul

        ' The right button hides this tile and brings triangle16_2 to the front. The placement
        ' checks below do not run.
        If e.button = 2 Then
            triangle16_1.Visible = False
            triangle16_2.Visible = True
            triangle16_2.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. A button value other than 1 or 2 leaves it
        ' as it is and still goes through all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All flags are cleared on every release so nothing from an earlier drop carries over.
        ' trg1, trg2 and trg3 mark the main snap of passes 1, 2 and 3. The trd* and trh* flags
        ' mark an extra matching side found in the same pass and decide whether rows 2 and 3 of
        ' the calculseul form are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the tile's own three numbers, fixed for triangle16_1. In the rows built below,
        ' chiffre1g is paired with a neighbour's d-side number, chiffre1d with a g-side number,
        ' and chiffre1b with an h-side number.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 5

        ' Builds every even-suffix name from triangle1_2 to triangle61_6, which is 183 names, and
        ' scans all of Panel1's controls for each one. The cost therefore grows with names times
        ' controls. Odd-suffix names are never candidates here, so triangle16_1 itself cannot be
        ' its own anchor.
        For a = 1 To 61
            For b = 2 To 6 Step 2


                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as placed tiles. They must also have a Top
                        ' above socle1.Top minus one tile height, so tiles whose bottom reaches
                        ' socle1's top are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so the
                            ' name triangle16_2 gives coul16_2d. couleur_triangle() is called with
                            ' couleur1 already set, and couleur is read after it.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()


                            'unicité du résultat


                            If triangle16_1.Top - ctrl.Top <= 10 And triangle16_1.Top - ctrl.Top >= -10 And triangle16_1.Left - (ctrl.Left + 30) <= 10 And triangle16_1.Left - (ctrl.Left + 30) >= -10 Then


                                ' Reaching here means the drop lies within 10 on both axes of the
                                ' spot 30 to the right of ctrl. For example, with ctrl at Top 100
                                ' and Left 200, a drop at Top 106 and Left 223 gives differences
                                ' of 6 and -7 and matches. Only a couleur of 2 or 4 on ctrl's d
                                ' side is accepted.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre must be set before chiffrage() runs. chiffred is
                                    ' read straight after that call and stored in chiffre2d for
                                    ' row 1.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps the tile to the exact grid spot, which is Top 100 and
                                    ' Left 230 in the example above. The exact-equality tests that
                                    ' follow depend on this.
                                    triangle16_1.Top = ctrl.Top
                                    triangle16_1.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' test this handler applies to other tiles. The scan keeps
                                    ' going after a snap, so a later control in range can still
                                    ' move the tile again or reject it.
                                    triangle16_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the tile back to triangle16_2's spot
                                    ' and ends the handler. No form opens and the counter is not
                                    ' raised.
                                    triangle16_1.Top = triangle16_2.Top
                                    triangle16_1.Left = triangle16_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Runs only after a pass 1 snap. It looks for a placed tile exactly 30 to the right at the
        ' same Top, whose g side needs couleur 3 or 4, and stores that tile's number in chiffre3g
        ' for row 2.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            ' Only placed tiles count here, but unlike the main scan there is no
                            ' socle1 limit. Tiles resting on the base can therefore still supply
                            ' extra sides.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' This uses exact equality instead of the tolerance of 10, because
                                ' the snap has already put triangle16_1 on the grid.
                                If triangle16_1.Left + 30 = ctrl2.Left And triangle16_1.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash undoes the snap completely, including setting
                                        ' Enabled back to True, so the tile can be dragged again.
                                        triangle16_1.Top = triangle16_2.Top
                                        triangle16_1.Left = triangle16_2.Left
                                        triangle16_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Runs the same kind of search for a placed tile exactly 53 below at the same Left. For
        ' example, a tile at Top 100 needs one at Top 153. That tile's h side needs couleur 1 or
        ' 4, and its number goes to chiffre4h for row 3.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()

                                If triangle16_1.Top + 53 = ctrl3.Top And triangle16_1.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle16_1.Top = triangle16_2.Top
                                        triangle16_1.Left = triangle16_2.Left
                                        triangle16_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over the odd-suffix names triangle1_1 to triangle61_5. If a placed tile
        ' already sits on exactly the same Top and Left, the drop is undone. triangle16_1 is in
        ' this list and is itself disabled after a snap, which is why its own name is excluded.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle16_1.Top = ctrl4.Top And triangle16_1.Left = ctrl4.Left And ctrl4.Name <> "triangle16_1" Then
                                triangle16_1.Enabled = True
                                triangle16_1.Top = triangle16_2.Top
                                triangle16_1.Left = triangle16_2.Left
                                triangle16_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Opens one calculseul form for a pass 1 snap and fills it row by row. Row 1 always comes
        ' from the main contact, and rows 2 and 3 are filled only when trd1 or trh1 is set.
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            ' Timer2 and valide are set in the same way whenever a calculseul form is opened, in
            ' all three passes.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves that row's numbers and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : the greater value by the > comparison goes first. With chiffre2d 6
                ' and chiffre1g 2 the row reads 6 - 2, and on a tie chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator, and Rnd returns a value in [0, 1). So 2 * Rnd()
                ' + 1 lies in [1, 3), and Int gives 1 or 2, which picks the order of the two
                ' factors.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's chiffre3g with chiffre1d, using the same sign
            ' and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the number from the tile below, chiffre4h, with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' A row with no matching side shows "/" in its numbers and result box, and that result
            ' box is disabled.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' total is blanked and disabled only when row 1 is the only filled row.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets a "nombrechiffre x" label, so a
            ' value of 3 shows "3 x". m1 and m2 are always set here, because row 1 exists whenever
            ' this form is built.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Pass 2 runs only when pass 1 found no anchor. It tries the spot 30 to the left of a
        ' placed tile and reads that tile's g side.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Uses the same anchor filters as pass 1: the tile must be placed and
                            ' above socle1's top minus a tile height.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()


                                'unicité du résultat


                                If triangle16_1.Top - ctrl.Top <= 10 And triangle16_1.Top - ctrl.Top >= -10 And triangle16_1.Left - (ctrl.Left - 30) <= 10 And triangle16_1.Left - (ctrl.Left - 30) >= -10 Then


                                    ' The drop must lie within 10 on both axes of (ctrl.Top,
                                    ' ctrl.Left - 30). With ctrl at Left 200, any Left from 160 to
                                    ' 180 is accepted. Only couleur 3 or 4 on ctrl's g side
                                    ' counts.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle16_1.Top = ctrl.Top
                                        triangle16_1.Left = ctrl.Left - 30
                                        triangle16_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch, and it is not
                                        ' cleared at the start of the handler with the other
                                        ' flags.
                                        gauche = 1
                                    Else
                                        triangle16_1.Top = triangle16_2.Top
                                        triangle16_1.Left = triangle16_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the tile snapped, this looks for a placed tile exactly 30 to its left whose d
            ' side has couleur 2 or 4. That tile's number becomes chiffre3d for row 2.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle16_1.Left - 30 = ctrl2.Left And triangle16_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle16_1.Top = triangle16_2.Top
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Runs the same check 53 below as in pass 1, feeding chiffre4h and setting trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()

                                    If triangle16_1.Top + 53 = ctrl3.Top And triangle16_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle16_1.Top = triangle16_2.Top
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Runs the same overlap guard as in pass 1. It also runs when pass 2 found no anchor,
            ' and in that case it compares the unsnapped drop position.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle16_1.Top = ctrl4.Top And triangle16_1.Left = ctrl4.Left And ctrl4.Name <> "triangle16_1" Then
                                    triangle16_1.Enabled = True
                                    triangle16_1.Top = triangle16_2.Top
                                    triangle16_1.Left = triangle16_2.Left
                                    triangle16_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this form, row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                calcul2 = New calculseul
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

        ' Pass 3 runs only when neither earlier pass snapped. It tries the spot 53 above a placed
        ' tile and reads that tile's h side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Applies the same placed-and-above-socle1 filter to anchors as the
                            ' other two passes.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()


                                'unicité du résultat


                                If triangle16_1.Top - ctrl.Top + 53 <= 10 And triangle16_1.Top - ctrl.Top + 53 >= -10 And triangle16_1.Left - ctrl.Left <= 10 And triangle16_1.Left - ctrl.Left >= -10 Then


                                    ' The test adds 53 to the Top difference. With ctrl at Top 300
                                    ' and Left 120, a drop at Top 250 and Left 125 gives 3 and 5,
                                    ' so the tile snaps to Top 247 and Left 120. Only couleur 1 or
                                    ' 4 is accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle16_1.Top = ctrl.Top - 53
                                        triangle16_1.Left = ctrl.Left
                                        triangle16_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle16_1.Top = triangle16_2.Top
                                        triangle16_1.Left = triangle16_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Looks for a placed tile exactly 30 to the left at the same Top. If its d side has
            ' couleur 2 or 4, its number goes to chiffre3d and trd3 is set.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle16_1.Left - 30 = ctrl2.Left And triangle16_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle16_1.Top = triangle16_2.Top
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for a placed tile exactly 30 to the right at the same Top, accepting couleur 3
            ' or 4 on its g side. A match stores chiffre3g and also sets trd3.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle16_1.Left + 30 = ctrl3.Left And triangle16_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle16_1.Top = triangle16_2.Top
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Runs the overlap guard again, so a drop onto an occupied spot is undone whatever
            ' pass 3 found.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle16_1.Top = ctrl4.Top And triangle16_1.Left = ctrl4.Left And ctrl4.Name <> "triangle16_1" Then
                                    triangle16_1.Enabled = True
                                    triangle16_1.Top = triangle16_2.Top
                                    triangle16_1.Left = triangle16_2.Left
                                    triangle16_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' In this form, row 1 pairs chiffre2h with chiffre1b and row 2 pairs chiffre3d with
            ' chiffre1g. Both rows follow the same sign and ordering rules as the other passes.
            If trg3 = 1 Then
                calcul3 = New calculseul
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

                ' As in the other passes, each missing row shows "/", and total is blanked only
                ' when both extra rows are missing.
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

        ' A release that snapped in any pass counts one more placed tile, and the new count is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A drop that matched no anchor and was not rejected earlier still goes back to
        ' triangle16_2's spot.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_1.Top = triangle16_2.Top
            triangle16_1.Left = triangle16_2.Left
        End If

    End Sub


End Class
