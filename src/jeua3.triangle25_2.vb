' Handles the release of the draggable triangle25_2 piece on Panel1. A right click swaps it for
' triangle25_3, while a drop tries to snap it beside a triangle already placed, meaning a disabled
' control whose name ends in an odd index. Three placements are tried in order: 30 px to the right
' of a placed triangle, 30 px to its left, or 53 px below it. The first that fits fixes the piece,
' disables it and reads the facing edge's number through chiffrage; up to two more touching
' neighbours are then checked for colour and their numbers collected. Finally a calculseul window
' opens with one operation row per touching edge. The shared tr* flags, chiffre* values and the
' couleur value read after couleur_triangle carry state between steps; a wrong colour or an
' overlap sends the piece back to triangle25_1's position and exits before the counter rises.
Imports System.Drawing.drawing2d

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle25_2. In the TransPicture event arguments, button 1
    ''' is the left button and 2 the right one; any button other than 2 goes on to the snap logic.
    ''' </summary>
    Private Sub triangle25_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_2.MouseUpEvent

        ' Right button: swap the piece for triangle25_3 and stop, leaving every flag, position and
        ' counter untouched.
        If e.button = 2 Then
            triangle25_2.Visible = False
            triangle25_3.Visible = True
            ' BringToFront raises triangle25_3 to the top of its container's z-order, so the shown
            ' piece is not drawn behind the others.
            triangle25_3.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' A left release clears _mouseDown. The placement logic below runs whether or not this
            ' branch was taken.
            _mouseDown = False
        End If

        ' All nine flags are cleared on each drop so a result from an earlier drop cannot leak
        ' into this one. trg1, trg2 and trg3 record which of the three placements snapped; trd*
        ' and trh* record the two extra neighbours found for that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own edge numbers, fixed for triangle25_2: 9 on g, 4 on d and 9 on h. Each is
        ' paired later with the number read from the neighbour touching that side.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 9

        ' Placement 1 looks for a placed triangle 30 px to the left of the drop. Candidates are
        ' the odd-index names _1, _3 and _5 for rows 1 to 61, 183 names in all, and each is found
        ' by scanning every control of Panel1. triangle25_2 never matches here because its own
        ' index is even.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must already be placed (disabled). The piece must also have
                        ' been dropped higher than socle1's top minus one triangle height; lower
                        ' drops never snap in this placement.
                        If ctrl.Enabled = False And triangle25_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 strips the eight-letter "triangle" prefix, so
                            ' triangle7_3 gives coul7_3d. A length of 12 covers the longest name,
                            ' triangle61_5. The d suffix is the one used whenever the neighbour
                            ' lies to the left of the piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for each placed candidate before the distance
                            ' test. The couleur value tested next only matters when that test
                            ' passes.
                            couleur_triangle()
                            ' Snap window: the vertical gap and the horizontal gap to ctrl.Left +
                            ' 30 must both lie within ±10 px. Example: ctrl at Left 100, Top 200
                            ' and a drop at Left 137, Top 195 give 7 and -5, so the piece snaps to
                            ' Left 130, Top 200.
                            If triangle25_2.Top - ctrl.Top <= 10 And triangle25_2.Top - ctrl.Top >= -10 And triangle25_2.Left - (ctrl.Left + 30) <= 10 And triangle25_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colours 1 and 4 accept this side. Any other colour inside the
                                ' window rejects the drop outright; the other two placements are
                                ' not tried.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffred is read after chiffrage runs on the same edge name.
                                    ' Its value is kept in chiffre2d as the neighbour number of
                                    ' the first operation row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Moving to exact coordinates lets the neighbour scans that
                                    ' follow use plain equality instead of a tolerance window.
                                    triangle25_2.Top = ctrl.Top
                                    triangle25_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. This is the same test
                                    ' the handler applies to every other triangle.
                                    triangle25_2.Enabled = False
                                    ' trg1 = 1 gates the two neighbour scans and the window for
                                    ' this placement, and it stops placements 2 and 3 from
                                    ' running.
                                    trg1 = 1
                                Else
                                    ' Wrong colour: send the piece back to triangle25_1's position
                                    ' and leave. No window opens and the counter does not change.
                                    triangle25_2.Top = triangle25_1.Top
                                    triangle25_2.Left = triangle25_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' With the piece snapped, look for a placed triangle exactly 30 px to its right. Its g
        ' edge must have colour 3 or 4. This scan has no height condition.
        If trg1 = 1 Then


            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the piece now sits on snapped
                                ' coordinates. Example: a piece at Left 130 accepts a neighbour at
                                ' Left 160 with the same Top.
                                If triangle25_2.Left + 30 = ctrl2.Left And triangle25_2.Top = ctrl2.Top Then
                                    ' A wrong colour here undoes the snap. The piece goes back and
                                    ' is re-enabled so it can be dragged again, and Exit Sub skips
                                    ' both the window and the counter.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is the neighbour number for the second row. It
                                        ' is paired with the piece's chiffre1d.
                                        chiffre3g = chiffreg
                                        ' trd1 decides later whether row 2 is filled or blanked
                                        ' with "/".
                                        trd1 = 1

                                    Else
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        triangle25_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check: a placed triangle directly above, 53 px higher with the same Left. Top
        ' grows downward, so Top - 53 is the row above. Its b edge must have colour 2 or 4.
        If trg1 = 1 Then


            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle25_2.Top - 53 = ctrl3.Top And triangle25_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third row and is paired with
                                        ' chiffre1h. trh1 then marks that row as present.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' As with the right-hand neighbour, a mismatch here
                                        ' cancels the whole drop, even if row 2 was already
                                        ' accepted.
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        triangle25_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        ' Overlap check against placed even-index triangles: if one sits at exactly the piece's
        ' position, the drop is refused. This runs whether or not placement 1 snapped; without a
        ' snap it compares the raw drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test excludes triangle25_2 itself. It is an even-index
                            ' triangle too, and once snapped and disabled it would otherwise
                            ' always match its own position.
                            If triangle25_2.Top = ctrl4.Top And triangle25_2.Left = ctrl4.Left And ctrl4.Name <> "triangle25_2" Then
                                ' Re-enabling undoes any snap made above so the piece can be
                                ' picked up again; Exit Sub skips the window and the counter.
                                triangle25_2.Enabled = True
                                triangle25_2.Top = triangle25_1.Top
                                triangle25_2.Left = triangle25_1.Left
                                triangle25_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Placement 1 succeeded: build the exercise. Row 1 always exists here; rows 2 and 3 are
        ' filled only if trd1 or trh1 is set.
        If trg1 = 1 Then

            ' Show is modeless, so the handler carries on and fills the fields of the window it
            ' just opened. Each successful drop opens a new calculseul window.
            Dim fenetreop As New calculseul
            fenetreop.Show()

            ' operation selects the sign: 1 is +, 2 is -, 3 is x and 4 is ":". For + the neighbour
            ' number comes first.
            If operation = 1 Then
                fenetreop.chiffre1.Text = chiffre2d
                fenetreop.chiffre2.Text = chiffre1g
                fenetreop.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first. Example: chiffre2d
                ' 3 and chiffre1g 9 show 9 - 3. A tie takes the else branch with chiffre1g first,
                ' which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    fenetreop.chiffre1.Text = chiffre2d
                    fenetreop.chiffre2.Text = chiffre1g
                Else
                    fenetreop.chiffre1.Text = chiffre1g
                    fenetreop.chiffre2.Text = chiffre2d
                End If
                fenetreop.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2, and that picks the operand order for the product.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    fenetreop.chiffre1.Text = chiffre2d
                    fenetreop.chiffre2.Text = chiffre1g
                Else
                    fenetreop.chiffre1.Text = chiffre1g
                    fenetreop.chiffre2.Text = chiffre2d
                End If
                fenetreop.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    fenetreop.chiffre1.Text = chiffre2d
                    fenetreop.chiffre2.Text = chiffre1g
                Else
                    fenetreop.chiffre1.Text = chiffre1g
                    fenetreop.chiffre2.Text = chiffre2d
                End If
                fenetreop.signe1.Text = ":"
            End If

            ' Row 2 pairs chiffre3g, from the neighbour on the right, with chiffre1d. The ordering
            ' rules are those of row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetreop.chiffre3.Text = chiffre3g
                    fenetreop.chiffre4.Text = chiffre1d
                    fenetreop.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetreop.chiffre3.Text = chiffre3g
                        fenetreop.chiffre4.Text = chiffre1d
                    Else
                        fenetreop.chiffre3.Text = chiffre1d
                        fenetreop.chiffre4.Text = chiffre3g
                    End If
                    fenetreop.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetreop.chiffre3.Text = chiffre3g
                        fenetreop.chiffre4.Text = chiffre1d
                    Else
                        fenetreop.chiffre3.Text = chiffre1d
                        fenetreop.chiffre4.Text = chiffre3g
                    End If
                    fenetreop.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetreop.chiffre3.Text = chiffre3g
                        fenetreop.chiffre4.Text = chiffre1d
                    Else
                        fenetreop.chiffre3.Text = chiffre1d
                        fenetreop.chiffre4.Text = chiffre3g
                    End If
                    fenetreop.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs chiffre4b, from the neighbour above, with chiffre1h, again under the
            ' same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetreop.chiffre5.Text = chiffre4b
                    fenetreop.chiffre6.Text = chiffre1h
                    fenetreop.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fenetreop.chiffre5.Text = chiffre4b
                        fenetreop.chiffre6.Text = chiffre1h
                    Else
                        fenetreop.chiffre5.Text = chiffre1h
                        fenetreop.chiffre6.Text = chiffre4b
                    End If
                    fenetreop.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetreop.chiffre5.Text = chiffre4b
                        fenetreop.chiffre6.Text = chiffre1h
                    Else
                        fenetreop.chiffre5.Text = chiffre1h
                        fenetreop.chiffre6.Text = chiffre4b
                    End If
                    fenetreop.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetreop.chiffre5.Text = chiffre4b
                        fenetreop.chiffre6.Text = chiffre1h
                    Else
                        fenetreop.chiffre5.Text = chiffre1h
                        fenetreop.chiffre6.Text = chiffre4b
                    End If
                    fenetreop.signe3.Text = ":"
                End If
            End If

            ' A missing row shows "/" in both operands and in its answer box. The box is disabled
            ' so it cannot be filled in.
            If trd1 = 0 Then
                fenetreop.chiffre3.Text = "/"
                fenetreop.chiffre4.Text = "/"
                fenetreop.resultat2.Text = "/"
                fenetreop.resultat2.Enabled = False
            End If

            ' Row 3 is blanked the same way when no neighbour above was accepted.
            If trh1 = 0 Then
                fenetreop.chiffre5.Text = "/"
                fenetreop.chiffre6.Text = "/"
                fenetreop.resultat3.Text = "/"
                fenetreop.resultat3.Enabled = False
            End If
            ' When only row 1 is filled, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                fenetreop.total.Text = "/"
                fenetreop.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". Labels of missing rows keep whatever text the window gave them.
            If chiffremultiple = 1 Then
                fenetreop.m1.Text = nombrechiffre & " x"
                fenetreop.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetreop.m3.Text = nombrechiffre & " x"
                    fenetreop.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetreop.m5.Text = nombrechiffre & " x"
                    fenetreop.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Placement 2 is tried only when placement 1 did not snap. It looks for a placed triangle
        ' 30 px to the right of the drop and reads that triangle's g edge, which needs colour 3 or
        ' 4.
        If trg1 = 0 Then


            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same placed-candidate and height conditions as placement 1
                            ' apply.
                            If ctrl.Enabled = False And triangle25_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The ±10 px window now centres on ctrl.Left - 30. Example: ctrl
                                ' at Left 100 and a drop at Left 65 give 65 - 70 = -5, which snaps
                                ' the piece to Left 70.
                                If triangle25_2.Top - ctrl.Top <= 10 And triangle25_2.Top - ctrl.Top >= -10 And triangle25_2.Left - (ctrl.Left - 30) <= 10 And triangle25_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is the neighbour number of row 1 for this
                                        ' placement, paired later with the piece's chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle25_2.Top = ctrl.Top
                                        triangle25_2.Left = ctrl.Left - 30
                                        triangle25_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement.
                                        gauche = 1
                                    Else
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' The second neighbour is exactly 30 px to the left. Its d edge needs colour 1 or 4,
            ' and its number becomes chiffre3d.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Equality again relies on the snapped position. Example: a
                                    ' piece at Left 70 matches a neighbour at Left 40 with the
                                    ' same Top.
                                    If triangle25_2.Left - 30 = ctrl2.Left And triangle25_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third neighbour is directly above, 53 px higher. Its b edge needs colour 2 or 4,
            ' and its number is stored in chiffre4b as in placement 1.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle25_2.Top - 53 = ctrl3.Top And triangle25_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left

                                            triangle25_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' The same overlap refusal as in placement 1, again skipping the piece's own name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' A coincident placed even-index triangle cancels the drop even
                                ' after the colour checks passed.
                                If triangle25_2.Top = ctrl4.Top And triangle25_2.Left = ctrl4.Left And ctrl4.Name <> "triangle25_2" Then
                                    triangle25_2.Enabled = True
                                    triangle25_2.Top = triangle25_1.Top
                                    triangle25_2.Left = triangle25_1.Left
                                    triangle25_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for placement 2: chiffre2g against chiffre1d, chiffre3d against chiffre1g, and
            ' chiffre4b against chiffre1h. The sides are mirrored compared with placement 1.
            If trg2 = 1 Then

                Dim fenetreop As New calculseul
                fenetreop.Show()

                ' The ordering rules are those of placement 1: fixed for +, greater first for -
                ' and ":", and random for x.
                If operation = 1 Then
                    fenetreop.chiffre1.Text = chiffre2g
                    fenetreop.chiffre2.Text = chiffre1d
                    fenetreop.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fenetreop.chiffre1.Text = chiffre2g
                        fenetreop.chiffre2.Text = chiffre1d
                    Else
                        fenetreop.chiffre1.Text = chiffre1d
                        fenetreop.chiffre2.Text = chiffre2g
                    End If
                    fenetreop.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetreop.chiffre1.Text = chiffre2g
                        fenetreop.chiffre2.Text = chiffre1d
                    Else
                        fenetreop.chiffre1.Text = chiffre1d
                        fenetreop.chiffre2.Text = chiffre2g
                    End If
                    fenetreop.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetreop.chiffre1.Text = chiffre2g
                        fenetreop.chiffre2.Text = chiffre1d
                    Else
                        fenetreop.chiffre1.Text = chiffre1d
                        fenetreop.chiffre2.Text = chiffre2g
                    End If
                    fenetreop.signe1.Text = ":"
                End If

                ' Row 2 exists only if a left-hand neighbour with colour 1 or 4 was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetreop.chiffre3.Text = chiffre3d
                        fenetreop.chiffre4.Text = chiffre1g
                        fenetreop.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetreop.chiffre3.Text = chiffre3d
                            fenetreop.chiffre4.Text = chiffre1g
                        Else
                            fenetreop.chiffre3.Text = chiffre1g
                            fenetreop.chiffre4.Text = chiffre3d
                        End If
                        fenetreop.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetreop.chiffre3.Text = chiffre3d
                            fenetreop.chiffre4.Text = chiffre1g
                        Else
                            fenetreop.chiffre3.Text = chiffre1g
                            fenetreop.chiffre4.Text = chiffre3d
                        End If
                        fenetreop.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetreop.chiffre3.Text = chiffre3d
                            fenetreop.chiffre4.Text = chiffre1g
                        Else
                            fenetreop.chiffre3.Text = chiffre1g
                            fenetreop.chiffre4.Text = chiffre3d
                        End If
                        fenetreop.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the neighbour above, exactly as in placement 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetreop.chiffre5.Text = chiffre4b
                        fenetreop.chiffre6.Text = chiffre1h
                        fenetreop.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetreop.chiffre5.Text = chiffre4b
                            fenetreop.chiffre6.Text = chiffre1h
                        Else
                            fenetreop.chiffre5.Text = chiffre1h
                            fenetreop.chiffre6.Text = chiffre4b
                        End If
                        fenetreop.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetreop.chiffre5.Text = chiffre4b
                            fenetreop.chiffre6.Text = chiffre1h
                        Else
                            fenetreop.chiffre5.Text = chiffre1h
                            fenetreop.chiffre6.Text = chiffre4b
                        End If
                        fenetreop.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetreop.chiffre5.Text = chiffre4b
                            fenetreop.chiffre6.Text = chiffre1h
                        Else
                            fenetreop.chiffre5.Text = chiffre1h
                            fenetreop.chiffre6.Text = chiffre4b
                        End If
                        fenetreop.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are blanked and disabled as in placement 1. The total
                ' is disabled only when both are missing.
                If trd2 = 0 Then
                    fenetreop.chiffre3.Text = "/"
                    fenetreop.chiffre4.Text = "/"
                    fenetreop.resultat2.Text = "/"
                    fenetreop.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetreop.chiffre5.Text = "/"
                    fenetreop.chiffre6.Text = "/"
                    fenetreop.resultat3.Text = "/"
                    fenetreop.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetreop.total.Text = "/"
                    fenetreop.total.Enabled = False
                End If

                ' The m labels are filled under the same chiffremultiple rule as placement 1.
                If chiffremultiple = 1 Then
                    fenetreop.m1.Text = nombrechiffre & " x"
                    fenetreop.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetreop.m3.Text = nombrechiffre & " x"
                        fenetreop.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetreop.m5.Text = nombrechiffre & " x"
                        fenetreop.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Placement 3 is tried only when neither side placement snapped. It looks for a placed
        ' triangle about 53 px above the drop and reads its b edge, which needs colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle25_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Window: the vertical gap minus 53 and the horizontal gap must
                                ' both lie within ±10 px. Example: ctrl at Top 200 and a drop at
                                ' Top 258 give 258 - 200 - 53 = 5, so the piece snaps to Top 253.
                                If triangle25_2.Top - ctrl.Top - 53 <= 10 And triangle25_2.Top - ctrl.Top - 53 >= -10 And triangle25_2.Left - ctrl.Left <= 10 And triangle25_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece lands one row below its target with the same
                                        ' Left. That is the position the side-neighbour scans
                                        ' below compare against.
                                        triangle25_2.Top = ctrl.Top + 53
                                        triangle25_2.Left = ctrl.Left
                                        triangle25_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Below a triangle, the two extra neighbours sit side by side. The first is 30 px to
            ' the left, with its d edge needing colour 1 or 4. Nothing above is scanned, because
            ' the snap target already occupies that spot.
            If trg3 = 1 Then


                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: a piece at Left 100 matches a left-hand neighbour
                                    ' at Left 70 with the same Top.
                                    If triangle25_2.Left - 30 = ctrl2.Left And triangle25_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right-hand neighbour, 30 px over, fills trh3 and chiffre4g. In this placement
            ' row 3 therefore comes from a side neighbour rather than from above.
            If trg3 = 1 Then


                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle25_2.Left + 30 = ctrl3.Left And triangle25_2.Top = ctrl3.Top Then
                                        ' g edges accept colours 3 and 4, as in the other
                                        ' placements.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same overlap refusal as in the other placements.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle25_2.Top = ctrl4.Top And triangle25_2.Left = ctrl4.Left And ctrl4.Name <> "triangle25_2" Then
                                    triangle25_2.Enabled = True
                                    triangle25_2.Top = triangle25_1.Top
                                    triangle25_2.Left = triangle25_1.Left
                                    triangle25_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Rows for placement 3: chiffre2b against chiffre1h, chiffre3d against chiffre1g, and
            ' chiffre4g against chiffre1d.
            If trg3 = 1 Then

                Dim fenetreop As New calculseul
                fenetreop.Show()

                ' The sign and operand order follow operation exactly as in placements 1 and 2.
                If operation = 1 Then
                    fenetreop.chiffre1.Text = chiffre2b
                    fenetreop.chiffre2.Text = chiffre1h
                    fenetreop.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        fenetreop.chiffre1.Text = chiffre2b
                        fenetreop.chiffre2.Text = chiffre1h
                    Else
                        fenetreop.chiffre1.Text = chiffre1h
                        fenetreop.chiffre2.Text = chiffre2b
                    End If
                    fenetreop.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetreop.chiffre1.Text = chiffre2b
                        fenetreop.chiffre2.Text = chiffre1h
                    Else
                        fenetreop.chiffre1.Text = chiffre1h
                        fenetreop.chiffre2.Text = chiffre2b
                    End If
                    fenetreop.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetreop.chiffre1.Text = chiffre2b
                        fenetreop.chiffre2.Text = chiffre1h
                    Else
                        fenetreop.chiffre1.Text = chiffre1h
                        fenetreop.chiffre2.Text = chiffre2b
                    End If
                    fenetreop.signe1.Text = ":"
                End If

                ' Row 2 comes from the left-hand neighbour, which sets trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetreop.chiffre3.Text = chiffre3d
                        fenetreop.chiffre4.Text = chiffre1g
                        fenetreop.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetreop.chiffre3.Text = chiffre3d
                            fenetreop.chiffre4.Text = chiffre1g
                        Else
                            fenetreop.chiffre3.Text = chiffre1g
                            fenetreop.chiffre4.Text = chiffre3d
                        End If
                        fenetreop.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetreop.chiffre3.Text = chiffre3d
                            fenetreop.chiffre4.Text = chiffre1g
                        Else
                            fenetreop.chiffre3.Text = chiffre1g
                            fenetreop.chiffre4.Text = chiffre3d
                        End If
                        fenetreop.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetreop.chiffre3.Text = chiffre3d
                            fenetreop.chiffre4.Text = chiffre1g
                        Else
                            fenetreop.chiffre3.Text = chiffre1g
                            fenetreop.chiffre4.Text = chiffre3d
                        End If
                        fenetreop.signe2.Text = ":"
                    End If
                End If
                ' Row 3 comes from the right-hand neighbour, which sets trh3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetreop.chiffre5.Text = chiffre4g
                        fenetreop.chiffre6.Text = chiffre1d
                        fenetreop.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fenetreop.chiffre5.Text = chiffre4g
                            fenetreop.chiffre6.Text = chiffre1d
                        Else
                            fenetreop.chiffre5.Text = chiffre1d
                            fenetreop.chiffre6.Text = chiffre4g
                        End If
                        fenetreop.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetreop.chiffre5.Text = chiffre4g
                            fenetreop.chiffre6.Text = chiffre1d
                        Else
                            fenetreop.chiffre5.Text = chiffre1d
                            fenetreop.chiffre6.Text = chiffre4g
                        End If
                        fenetreop.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetreop.chiffre5.Text = chiffre4g
                            fenetreop.chiffre6.Text = chiffre1d
                        Else
                            fenetreop.chiffre5.Text = chiffre1d
                            fenetreop.chiffre6.Text = chiffre4g
                        End If
                        fenetreop.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and disabled as before. The total box is closed only
                ' when neither side neighbour was found.
                If trd3 = 0 Then
                    fenetreop.chiffre3.Text = "/"
                    fenetreop.chiffre4.Text = "/"
                    fenetreop.resultat2.Text = "/"
                    fenetreop.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    fenetreop.chiffre5.Text = "/"
                    fenetreop.chiffre6.Text = "/"
                    fenetreop.resultat3.Text = "/"
                    fenetreop.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetreop.total.Text = "/"
                    fenetreop.total.Enabled = False
                End If

                ' The m labels again follow chiffremultiple, for the filled rows only.
                If chiffremultiple = 1 Then
                    fenetreop.m1.Text = nombrechiffre & " x"
                    fenetreop.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetreop.m3.Text = nombrechiffre & " x"
                        fenetreop.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetreop.m5.Text = nombrechiffre & " x"
                        fenetreop.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' No placement snapped. This covers drops that were too low, drops outside every window
        ' and drops that only passed the overlap check. The piece returns to triangle25_1's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_2.Top = triangle25_1.Top
            triangle25_2.Left = triangle25_1.Left
        End If

        ' Each successful drop adds one to compteurtriangle and shows it in compteur. Rejected
        ' drops exited earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
