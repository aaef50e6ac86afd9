' Handles dropping the triangle8_4 piece on the board in Panel1: it snaps the piece beside an
' already placed piece, checks the touching sides, and opens a calculseul form with one to three
' arithmetic rows built from the touching values. Three placements are tried in turn, each only
' when the earlier ones did not snap. For the one that snaps, up to two more neighbours are looked
' up at exact offsets of 30 pixels sideways or 53 pixels vertically. Side codes and values come
' from the shared helpers couleur_triangle and chiffrage, which are fed a key through couleur1 or
' chiffre; the code then reads couleur and chiffred, chiffreg or chiffreb, so each key must be set
' just before its call. A refused side or an overlap sends the piece back to triangle8_1's
' position and ends the handler, while a completed placement raises the shared compteurtriangle
' count.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Handles the release of piece triangle8_4. A right-button release swaps this piece for
    ''' triangle8_5. Any other release then tries to snap the piece against a placed piece in three
    ''' directions, one after the other: to its right, to its left, then below it. At most one
    ''' direction succeeds, because each later pass runs only when every earlier flag is still 0.
    ''' </summary>
    Private Sub triangle8_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_4.MouseUpEvent
        ' In the TransPicture mouse events, button 2 is the right button and 1 the left. A right
        ' release returns here, so the placement logic below does not run for triangle8_4.
        If e.button = 2 Then
            ' The right button only flips the piece to its other orientation. The handler returns
            ' before the drag flag is touched, so _mouseDown keeps its value and nothing is placed
            ' or counted.
            triangle8_4.Visible = False
            triangle8_5.Visible = True
            triangle8_5.BringToFront()
            Exit Sub

        End If
        ' Only a left release clears the drag flag. A release of any other button that is not the
        ' right one still runs the whole placement logic below, with _mouseDown left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Nine shared flags record, for placements 1, 2 and 3, whether the piece snapped (trg),
        ' found a second neighbour (trd) and found a third neighbour (trh). They must be cleared
        ' on every release, because tests such as trg1 = 0 decide whether later passes run at all.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge values. Each one is paired with the value of the neighbour edge
        ' that touches it: chiffre1g with a neighbour's d value, chiffre1d with a g value, and
        ' chiffre1h with a b value. All nine calculation rows below follow this pairing.
        chiffre1g = 2
        chiffre1d = 1
        chiffre1h = 7
        ' Placement 1 looks for a placed piece that triangle8_4 can sit 30 pixels to the right of.
        ' Only names with an odd second index (_1, _3, _5) are candidates, so triangle8_4 never
        ' matches itself here. For each of the 61 × 3 = 183 names, the whole Panel1.Controls
        ' collection is scanned.
        For a = 1 To 61 Step 1

            For b = 1 To 5 Step 2


                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control is a piece already fixed on the board. The drop must
                        ' also lie more than one piece height above socle1's top. For example,
                        ' with socle1.Top at 500 and a height of 53, only Top values up to 446
                        ' qualify.
                        If ctrl.Enabled = False And triangle8_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_3 gives the key coul12_3d. The suffix d, g
                            ' or b chooses which side couleur_triangle is asked about, and couleur
                            ' is tested right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the spot 30 pixels right of the
                            ' candidate, at the same height. Example: a candidate at Left 100, Top
                            ' 200 and a drop at Left 135, Top 195 give offsets 5 and −5, so the
                            ' piece snaps to Left 130, Top 200.
                            If triangle8_4.Top - ctrl.Top <= 10 And triangle8_4.Top - ctrl.Top >= -10 And triangle8_4.Left - (ctrl.Left + 30) <= 10 And triangle8_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' The d side accepts codes 3 and 4; elsewhere the g side accepts 2
                                ' or 4 and the b side accepts 1 or 4, so code 4 passes on every
                                ' side. Any other code inside the window sends the piece back and
                                ' exits, so no form is opened and nothing is counted.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works on the key in chiffre. The side value is
                                    ' then read from chiffred and kept in chiffre2d, which later
                                    ' fills row 1 of the calculation form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle8_4.Top = ctrl.Top
                                    triangle8_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same test
                                    ' used above to recognise board pieces. The scan does not stop
                                    ' after a match, so a later candidate whose window also covers
                                    ' the new position is still tested and can overwrite chiffre2d
                                    ' or send the piece back.
                                    triangle8_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle8_1's coordinates serve in every branch as the
                                    ' return spot for a refused drop.
                                    triangle8_4.Top = triangle8_1.Top
                                    triangle8_4.Left = triangle8_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next

        Next
        ' For the second neighbour of placement 1, the lookup needs a placed piece exactly 30
        ' pixels to the right at the same Top. Exact equality works here because the snap has
        ' already set whole coordinates. That piece's g side is checked, and its value goes to
        ' chiffre3g.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The match tests positions only. The key for couleur_triangle is
                                ' built before the test, so couleur is looked up for every
                                ' disabled candidate, even those that do not match.
                                If triangle8_4.Left + 30 = ctrl2.Left And triangle8_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour whose side refuses the piece undoes the
                                        ' snap: the piece goes back and is re-enabled so it can be
                                        ' dragged again. trg1 stays 1, but the handler exits
                                        ' before the counter or the calculation form are reached.
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        triangle8_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If
        ' For the third neighbour of placement 1, the lookup needs a placed piece at the same Left
        ' whose Top is exactly 53 less, which is higher on screen in WinForms coordinates. Its b
        ' side must hold code 1 or 4, and its value goes to chiffre4b.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a piece snapped at Top 253, Left 130 matches a placed
                                ' piece at Top 200, Left 130, but not one at Top 201.
                                If triangle8_4.Top - 53 = ctrl3.Top And triangle8_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        triangle8_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' This overlap check covers the even-indexed pieces (_2, _4, _6), which the neighbour
        ' passes never examine. If any of them is placed at exactly the same Top and Left,
        ' triangle8_4 is sent back and re-enabled. The check runs even when nothing snapped.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself, because
                            ' triangle8_4 has an even index and is disabled once it has snapped.
                            If triangle8_4.Top = ctrl4.Top And triangle8_4.Left = ctrl4.Left And ctrl4.Name <> "triangle8_4" Then
                                triangle8_4.Enabled = True
                                triangle8_4.Top = triangle8_1.Top
                                triangle8_4.Left = triangle8_1.Left
                                triangle8_4.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next

            Next
        Next
        If trg1 = 1 Then


            ' A new calculseul form is created and shown for each completed placement. Row 1 holds
            ' the snapped pair, row 2 the second neighbour pair and row 3 the third neighbour
            ' pair.
            Dim calc As New calculseul

            calc.Show()
            ' These shared signals are set as soon as the calculation form is opened, before any
            ' of its rows are filled.
            Timer2.Enabled = True
            valide.Text = "1"



            ' operation chooses the sign: 1 gives +, 2 gives −, 3 gives × and 4 gives :. Any other
            ' value fills nothing in row 1. Here row 1 pairs the neighbour's d value, chiffre2d,
            ' with chiffre1g.
            If operation = 1 Then

                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger value goes first, so the difference is never
                ' negative. For example, chiffre2d 5 and chiffre1g 2 show 5 - 2, while chiffre2d 1
                ' shows 2 - 1. Equal values take the Else branch, where the order makes no
                ' difference.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g

                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d


                End If
                calc.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal
                ' chance, and that choice sets the order of the two factors. Randomize without an
                ' argument reseeds from the system timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d

                End If
                calc.signe1.Text = "x"


            ElseIf operation = 4 Then

                ' Division orders the pair the same way subtraction does, with the larger value
                ' first.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d

                End If
                calc.signe1.Text = ":"

            End If

            ' Row 2 pairs the second neighbour's value (chiffre3g) with chiffre1d. It follows the
            ' same rules for order and sign as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    calc.chiffre3.Text = chiffre3g

                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"

                ElseIf operation = 2 Then

                    ' As in row 1, the larger value goes first for subtraction and division, and
                    ' multiplication draws its order again.
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d

                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g


                    End If
                    calc.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g

                    End If
                    calc.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g

                    End If
                    calc.signe2.Text = ":"

                End If
            End If

            ' Row 3 pairs the upper neighbour's b value (chiffre4b) with chiffre1h, using the same
            ' rules again.
            If trh1 = 1 Then

                If operation = 1 Then

                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h

                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b


                    End If
                    calc.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b

                    End If
                    calc.signe3.Text = "x"


                ElseIf operation = 4 Then


                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h

                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b


                    End If
                    calc.signe3.Text = ":"

                End If
            End If


            ' A row whose neighbour was not found is blanked with "/" in both operands and in the
            ' answer, and its answer box is disabled, so the player only answers rows that exist.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"

                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"

                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False

            End If
            ' When neither extra neighbour exists, only row 1 remains, so the total box is blanked
            ' and disabled as well.
            If trd1 = 0 And trh1 = 0 Then

                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' With chiffremultiple at 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". Labels of rows without a neighbour are left as the new form sets
            ' them.
            If chiffremultiple = 1 Then

                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Placement 2 is tried only when placement 1 did not snap. The piece sits 30 pixels to the
        ' left of a placed piece, whose g side (code 2 or 4) supplies chiffre2g.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle8_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same ±10 window, centred 30 pixels left of the
                                ' candidate. A candidate at Left 100 accepts drops with Left 60 to
                                ' 80 and snaps the piece to Left 70.
                                If triangle8_4.Top - ctrl.Top <= 10 And triangle8_4.Top - ctrl.Top >= -10 And triangle8_4.Left - (ctrl.Left - 30) <= 10 And triangle8_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle8_4.Top = ctrl.Top
                                        triangle8_4.Left = ctrl.Left - 30
                                        triangle8_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is never reset
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next
            ' For the second neighbour of placement 2, the lookup needs a placed piece exactly 30
            ' pixels to the left at the same Top. Its d side must hold 3 or 4, and its value
            ' becomes chiffre3d.
            If trg2 = 1 Then


                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: a piece snapped at Left 70 matches a placed piece
                                    ' at Left 40 on the same Top.
                                    If triangle8_4.Left - 30 = ctrl2.Left And triangle8_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' The third neighbour of placement 2 uses the same exact test for a piece 53 pixels
            ' higher, and the same chiffre4b field, as placement 1.
            If trg2 = 1 Then


                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' Only an exact position match reaches the side check, so a
                                    ' piece one pixel off is ignored rather than refused.
                                    If triangle8_4.Top - 53 = ctrl3.Top And triangle8_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' The overlap check is repeated here because this placement may have moved the piece
            ' onto an even-indexed piece.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_4.Top = ctrl4.Top And triangle8_4.Left = ctrl4.Left And ctrl4.Name <> "triangle8_4" Then
                                    triangle8_4.Enabled = True
                                    triangle8_4.Top = triangle8_1.Top
                                    triangle8_4.Left = triangle8_1.Left
                                    triangle8_4.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next

                Next
            Next

            ' Placement 2's form pairs chiffre2g with chiffre1d in row 1, chiffre3d with chiffre1g
            ' in row 2, and chiffre4b with chiffre1h in row 3. Order, signs and blanking follow
            ' the same rules as placement 1.
            If trg2 = 1 Then


                Dim calc As New calculseul

                calc.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then

                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d

                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g


                    End If
                    calc.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g

                    End If
                    calc.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g

                    End If
                    calc.signe1.Text = ":"

                End If

                ' Row 2 exists only if a piece was found 30 pixels to the left.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calc.chiffre3.Text = chiffre3d

                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d


                        End If
                        calc.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If
                        calc.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If
                        calc.signe2.Text = ":"

                    End If
                End If

                ' Row 3 exists only if a piece was found 53 pixels higher.
                If trh2 = 1 Then

                    If operation = 1 Then

                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                        calc.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h

                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b


                        End If
                        calc.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b

                        End If
                        calc.signe3.Text = "x"


                    ElseIf operation = 4 Then


                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h

                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b


                        End If
                        calc.signe3.Text = ":"

                    End If
                End If


                ' This blanking uses the trd2 and trh2 flags, so the state left by placement 1 has
                ' no effect here.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"

                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"

                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then

                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                ' The m labels follow the same rule as in placement 1: m1 and m2 are always set,
                ' and the other pairs are set only for rows that exist.
                If chiffremultiple = 1 Then

                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Placement 3 runs only when neither earlier placement snapped. The piece sits 53 pixels
        ' lower than a placed piece at the same Left, and that piece's b side (code 1 or 4)
        ' supplies chiffre2b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle8_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window subtracts the 53-pixel step before comparing. A
                                ' candidate at Top 200 accepts drops with Top 243 to 263 and a
                                ' Left within 10, and the piece snaps to Top 253.
                                If triangle8_4.Top - ctrl.Top - 53 <= 10 And triangle8_4.Top - ctrl.Top - 53 >= -10 And triangle8_4.Left - ctrl.Left <= 10 And triangle8_4.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping sets whole coordinates, so the neighbour
                                        ' lookups that follow can use exact equality.
                                        triangle8_4.Top = ctrl.Top + 53
                                        triangle8_4.Left = ctrl.Left
                                        triangle8_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next
            ' Both further neighbours of placement 3 lie sideways, at exact 30-pixel offsets. The
            ' one on the left must hold code 3 or 4 on its d side, and its value goes to chiffre3d
            ' with trd3 set.
            If trg3 = 1 Then


                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_4.Left - 30 = ctrl2.Left And triangle8_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' The piece on the right must hold code 2 or 4 on its g side. Its value goes to
            ' chiffre4g, and here trh3 marks this sideways neighbour rather than one above.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle8_4.Left + 30 = ctrl3.Left And triangle8_4.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' This overlap check follows placement 3; it is the last point at which the drop can
            ' still be refused.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_4.Top = ctrl4.Top And triangle8_4.Left = ctrl4.Left And ctrl4.Name <> "triangle8_4" Then
                                    triangle8_4.Enabled = True
                                    triangle8_4.Top = triangle8_1.Top
                                    triangle8_4.Left = triangle8_1.Left
                                    triangle8_4.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next

                Next
            Next
            ' Placement 3's form pairs chiffre2b with chiffre1h in row 1, chiffre3d with chiffre1g
            ' in row 2, and chiffre4g with chiffre1d in row 3.
            If trg3 = 1 Then


                Dim calc As New calculseul

                calc.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then

                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h

                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b


                    End If
                    calc.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b

                    End If
                    calc.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b

                    End If
                    calc.signe1.Text = ":"

                End If

                ' Row 2 exists only if a piece was found 30 pixels to the left.
                If trd3 = 1 Then

                    If operation = 1 Then

                        calc.chiffre3.Text = chiffre3d

                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d


                        End If
                        calc.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If
                        calc.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If
                        calc.signe2.Text = ":"

                    End If
                End If

                ' Row 3 exists only if a piece was found 30 pixels to the right.
                If trh3 = 1 Then

                    If operation = 1 Then

                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d

                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g


                        End If
                        calc.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g

                        End If
                        calc.signe3.Text = "x"


                    ElseIf operation = 4 Then


                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d

                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g


                        End If
                        calc.signe3.Text = ":"

                    End If
                End If


                ' Blanking and the m labels depend only on trd3 and trh3, with the same rules as
                ' the earlier placements.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"

                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"

                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then

                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When none of the three placements snapped, the piece returns to triangle8_1's position.
        ' Enabled is not changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle8_4.Top = triangle8_1.Top
            triangle8_4.Left = triangle8_1.Left


        End If
        ' A flag can only be 1 here after a completed placement, because every refusal above exits
        ' first. The shared compteurtriangle count therefore rises by exactly one per accepted
        ' drop and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle


        End If

    End Sub

End Class
