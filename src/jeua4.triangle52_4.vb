' Handles the mouse release on the triangle52_4 tile of jeua4. A right click swaps it for
' triangle52_5; any other release tries to snap it to the right of, to the left of, or beneath an
' already placed tile, in that order. Each attempt first snaps to a disabled odd-suffixed tile
' within 10 pixels, then looks for exact neighbours on the tile's other two edges, and sends the
' tile back to triangle52_1's position when the couleur value read after couleur_triangle is not
' accepted for that edge. Values collected through chiffrage feed a new calculseul window built
' according to operation, and compteurtriangle counts successful drops.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Placement is tried as up to three alternatives guarded by trg1, trg2 and trg3. The second
    ''' alternative runs only when the first did not snap, and the third only when neither did. Each
    ''' alternative ends with an overlap test and then fills a calculseul window. Any rejection
    ''' leaves through Exit Sub, so a rejected drop never opens the window and never reaches the
    ''' counter at the end.
    ''' </summary>
    Private Sub triangle52_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_4.MouseUpEvent

        ' Button 2 swaps this tile for triangle52_5. The placement passes below do not run after a
        ' right click.
        If e.button = 2 Then
            triangle52_4.Visible = False
            triangle52_5.Visible = True
            triangle52_5.BringToFront()
            Exit Sub

        End If
        ' Only button 1 clears _mouseDown. A release with any button other than 1 or 2 still runs
        ' every placement pass below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The flags are cleared on every release so that a previous drop cannot make a stage run
        ' now. The trg flags record which snap succeeded, and the trd and trh flags record whether
        ' the second and third neighbours were found for that snap.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own edge values. chiffre1g meets a neighbour's d value, chiffre1d
        ' meets a neighbour's g value, and chiffre1h meets a neighbour's b value; each is paired
        ' with the value read from that neighbour when the calculseul rows are written.
        chiffre1g = 4
        chiffre1d = 2
        chiffre1h = 6

        ' Snap toward a tile on the left: 61 × 3 = 183 candidate names with odd suffixes 1, 3 and
        ' 5 are built, and each one is compared against every control in Panel1 to find the
        ' control carrying that name.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' For example, a = 3 and b = 5 give "triangle3_5". Names that no control in Panel1
                ' carries simply never match.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as placed neighbours; this handler itself
                        ' disables triangle52_4 when it snaps. Snapping is also refused unless the
                        ' tile's Top is above socle1.Top minus one tile height
                        ' (triangle1_1.Height).
                        If ctrl.Enabled = False And triangle52_4.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 skips the eight characters of "triangle", and
                            ' the length 12 just takes the rest, so "triangle52_1" yields the key
                            ' "coul52_1d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every disabled candidate, even before the
                            ' distance test, so couleur always reflects the current ctrl when the
                            ' test below passes.
                            Call couleur_triangle()

                            ' The target spot is 30 px right of ctrl, with ±10 px tolerance on
                            ' both axes. Example: ctrl at Left 100 and Top 200 gives a target of
                            ' 130; a tile at Left 137 and Top 195 gives offsets of 7 and -5 and
                            ' snaps to (130, 200), while a tile at Left 141 gives an offset of 11
                            ' and does not snap.
                            If triangle52_4.Top - ctrl.Top <= 10 And triangle52_4.Top - ctrl.Top >= -10 And triangle52_4.Left - (ctrl.Left + 30) <= 10 And triangle52_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' On this edge only couleur 3 or 4 is accepted. Any other value
                                ' sends the tile back and ends the handler before any flag is set.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same key as couleur_triangle; its
                                    ' result is read from chiffred.
                                    Call chiffrage()
                                    ' This value is the neighbour's side of the first calculseul
                                    ' row, paired with chiffre1g.
                                    chiffre2d = chiffred
                                    triangle52_4.Top = ctrl.Top
                                    triangle52_4.Left = ctrl.Left+30
                                    ' Disabling marks the tile as placed. This is why every later
                                    ' rejection in this attempt sets Enabled back to True before
                                    ' returning the tile.
                                    triangle52_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A failed match puts the tile at triangle52_1's position.
                                    ' Enabled is not touched here because the tile has not been
                                    ' disabled yet.
                                    triangle52_4.Top = triangle52_1.Top
                                    triangle52_4.Left = triangle52_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    End If

                Next ctrl

            Next b
        Next a

        ' After a snap the tile sits exactly on the neighbour grid, so this stage uses exact
        ' equality. It looks for a disabled tile exactly 30 px to the right, whose g value meets
        ' chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then


                                ' This key carries the "g" suffix because the candidate's left
                                ' side faces this tile.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Exact match only: the candidate must have the same Top and a
                                ' Left equal to this tile's Left plus 30.
                                If triangle52_4.Left + 30 = ctrl2.Left And triangle52_4.Top = ctrl2.Top Then


                                    ' This edge accepts couleur 1 through 4. Any other value
                                    ' rejects the whole drop, even though the first snap already
                                    ' succeeded.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the second
                                        ' calculseul row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile must be re-enabled because the snap above
                                        ' disabled it. trg1 stays 1, but Exit Sub means nothing
                                        ' reads it.
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        triangle52_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2

                Next d
            Next c
        End If

        ' Third neighbour for the first attempt: a disabled tile exactly 53 px above with the same
        ' Left, whose b value meets chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()

                                ' Example: with this tile at Top 253 and Left 130, the candidate
                                ' must be at Top 200 and Left 130.
                                If triangle52_4.Top - 53 = ctrl3.Top And triangle52_4.Left = ctrl3.Left Then


                                    ' Only couleur 1 or 4 is accepted on this edge; 2 and 3 reject
                                    ' the drop.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        Call chiffrage()
                                        ' chiffre4b feeds the third calculseul row, paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' This rejection works like the one for the right-hand
                                        ' neighbour: the tile is re-enabled and sent home.
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        triangle52_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3

                Next g
            Next f
        End If


        ' The overlap test checks the even-suffixed tiles (2, 4, 6) for exact position equality.
        ' It runs even when no snap happened, in which case the tile has not moved onto the grid.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle52_4 has an even suffix and is disabled once snapped, so it
                            ' is excluded by name; otherwise it would always match itself.
                            If triangle52_4.Top = ctrl4.Top And triangle52_4.Left = ctrl4.Left And ctrl4.Name <> "triangle52_4" Then

                                triangle52_4.Enabled = True
                                triangle52_4.Top = triangle52_1.Top
                                triangle52_4.Left = triangle52_1.Left
                                triangle52_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next ctrl4

            Next i
        Next h

        ' A calculseul window opens only if the first attempt snapped and no later check rejected
        ' the drop.
        If trg1 = 1 Then
            ' A new window is created and shown on every accepted drop, and its fields are filled
            ' after Show.
            Dim calculseul As New calculseul()
            calculseul.Show()

            ' operation selects the sign of each row. For any value other than 1 to 4, chiffre1,
            ' chiffre2 and signe1 are left as the new window has them.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is written first. If chiffre2d holds 7, the row
                ' reads 7 - 4; if it holds 3, the row reads 4 - 3. Equal values take the Else
                ' branch.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd, and Int(2 * Rnd() + 1) gives 1 or 2. For example, Rnd 0.3
                ' gives 1.6 and therefore 1, while Rnd 0.7 gives 2.4 and therefore 2. The result
                ' only decides the order of the two factors.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction and writes ":" as its
                ' sign.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If



            ' The second row is filled only if the right-hand neighbour was found.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre1d is 2, so a chiffre3g of 5 gives 5 - 2 and a chiffre3g of
                    ' 1 gives 2 - 1.
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only if the neighbour above was found. It pairs chiffre4b
            ' with chiffre1h, which is 6.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' When the second row has no neighbour, its operands and result show "/", and
            ' resultat2 is disabled.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If


            ' The third row is handled the same way, using resultat3.
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' With only the first row present, total also shows "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of the rows that exist gets the prefix
            ' nombrechiffre & " x"; for example, a nombrechiffre of 3 gives "3 x". m1 and m2 are
            ' always set in this branch.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Snap toward a tile on the right, tried only when the first attempt found nothing.
        ' Rejections inside the first attempt have already left the handler.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle52_4.Top < socle1.Top - triangle1_1.Height Then


                                ' The candidate's "g" key is read because this tile would sit on
                                ' its left side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' The target spot is 30 px left of ctrl. Example: ctrl at Left 100
                                ' gives a target of 70, and a tile at Left 62 (offset -8) snaps
                                ' there.
                                If triangle52_4.Top - ctrl.Top <= 10 And triangle52_4.Top - ctrl.Top >= -10 And triangle52_4.Left - (ctrl.Left - 30) <= 10 And triangle52_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' This edge accepts couleur 1 through 4.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_4.Top = ctrl.Top
                                        triangle52_4.Left = ctrl.Left - 30
                                        triangle52_4.Enabled = False
                                        ' gauche is set to 1 only in this branch of the handler
                                        ' and is not cleared at the top of it.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next ctrl

                Next b
            Next a
            ' Exact neighbour 30 px to the left: its d value meets chiffre1g and is stored in
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle52_4.Left - 30 = ctrl2.Left And triangle52_4.Top = ctrl2.Top Then


                                        ' Only couleur 3 or 4 is accepted for a d edge, as in the
                                        ' first attempt.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            ' Re-enabled because the snap above disabled the tile.
                                            triangle52_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2

                    Next d
                Next c
            End If

            ' The neighbour above is checked exactly as in the first attempt, except that the
            ' result goes to trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()

                                    If triangle52_4.Top - 53 = ctrl3.Top And triangle52_4.Left = ctrl3.Left Then


                                        ' The rule for a b edge is unchanged: only couleur 1 or 4
                                        ' is accepted.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3

                    Next g
                Next f
            End If


            ' The same overlap test against even-suffixed tiles runs again, now with the position
            ' this attempt snapped to.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle52_4.Top = ctrl4.Top And triangle52_4.Left = ctrl4.Left And ctrl4.Name <> "triangle52_4" Then

                                    triangle52_4.Enabled = True
                                    triangle52_4.Top = triangle52_1.Top
                                    triangle52_4.Left = triangle52_1.Left
                                    triangle52_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next ctrl4

                Next i
            Next h

            ' Rows for this attempt pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul As New calculseul()
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre1d is 2, so a chiffre2g of 4 gives 4 - 2.
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' The second row exists only if the left neighbour was found.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' The third row is the vertical pair, filled only if the neighbour above was
                ' found.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' Placeholders and disabled result boxes follow the same rules as in the first
                ' attempt, but use the trd2 and trh2 flags.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If


                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' Multiplier prefixes are again applied only to the rows that exist.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Snap beneath a placed tile, tried only when both side attempts failed.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle52_4.Top < socle1.Top - triangle1_1.Height Then


                                ' The candidate's bottom edge is checked, so its key ends in "b".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()

                                ' The target is 53 px below ctrl with the same Left. Example: ctrl
                                ' at Top 100 gives a target of 153, and a tile at Top 160 leaves
                                ' 160 - 100 - 53 = 7, so it snaps.
                                If triangle52_4.Top - ctrl.Top - 53 <= 10 And triangle52_4.Top - ctrl.Top - 53 >= -10 And triangle52_4.Left - ctrl.Left <= 10 And triangle52_4.Left - ctrl.Left >= -10 Then

                                    ' The b edge again accepts only couleur 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' The Top is set to ctrl.Top + 53, so the neighbour tests
                                        ' below compare exact values from this grid position.
                                        triangle52_4.Top = ctrl.Top + 53
                                        triangle52_4.Left = ctrl.Left
                                        triangle52_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next ctrl

                Next b
            Next a
            ' Exact neighbour 30 px to the left: its d value goes to chiffre3d and later meets
            ' chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle52_4.Left - 30 = ctrl2.Left And triangle52_4.Top = ctrl2.Top Then


                                        ' A d edge accepts couleur 3 or 4.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2

                    Next d
                Next c
            End If

            ' Exact neighbour 30 px to the right: its g value goes to chiffre4g and sets trh3, so
            ' in this attempt the third row holds a horizontal pair.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If triangle52_4.Left + 30 = ctrl3.Left And triangle52_4.Top = ctrl3.Top Then


                                        ' A g edge accepts couleur 1 through 4.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3

                    Next g
                Next f
            End If

            ' The overlap test runs once more, for the position beneath the placed tile.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle52_4.Top = ctrl4.Top And triangle52_4.Left = ctrl4.Left And ctrl4.Name <> "triangle52_4" Then

                                    triangle52_4.Enabled = True
                                    triangle52_4.Top = triangle52_1.Top
                                    triangle52_4.Left = triangle52_1.Left
                                    triangle52_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next ctrl4

                Next i
            Next h

            ' The first row here pairs chiffre2b with chiffre1h.
            If trg3 = 1 Then
                Dim calculseul As New calculseul()
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' The second row pairs chiffre3d with chiffre1g when the left neighbour exists.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' The third row pairs chiffre4g with chiffre1d when the right neighbour exists.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' Missing rows show "/" and have their result boxes disabled, just as in the other
                ' two attempts.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' Multiplier prefixes are applied to the rows that exist.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        ' No attempt snapped, so the tile goes back to triangle52_1's position. Drops rejected
        ' earlier have already left through Exit Sub.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_4.Top = triangle52_1.Top
            triangle52_4.Left = triangle52_1.Left

        End If

        ' Reached only after an accepted snap with no rejection, so compteurtriangle rises by
        ' exactly one per successful drop and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
