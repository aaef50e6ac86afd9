' Handles the release of the draggable tile triangle27_3 on the game panel. It tries to snap the
' tile against a tile already placed there, checks the tile's other neighbours by their colour
' codes, and then opens a calculseul form filled with one arithmetic exercise per matched edge.
' Three placement cases are tried in order: anchor to the left, anchor to the right, then anchor
' below. Each later case runs only when the earlier ones found no anchor. Form-level fields carry
' the state: the trg/trd/trh flags record which edges matched, the chiffre fields hold the numbers
' supplied by chiffrage, couleur is read after couleur_triangle runs, and operation selects the
' sign. Any rejection sends the tile back to the position of triangle27_2 and ends the handler
' before a form opens.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse button release over triangle27_3. A left release also clears _mouseDown,
    ''' and any button other than the right one goes through the placement checks below.
    ''' </summary>
    Private Sub triangle27_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_3.MouseUpEvent


        ' The right button hides this tile and shows triangle27_4 in its place. The placement checks
        ' below do not run after a right release.
        If e.button = 2 Then 'clic droit
            triangle27_3.Visible = False
            triangle27_4.Visible = True
            ' BringToFront puts triangle27_4 above the other panel controls, so the swapped tile
            ' is drawn on top of its neighbours.
            triangle27_4.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' _mouseDown is a form-level flag; clearing it on a left release ends the drag state
            ' together with this drop.
            _mouseDown = False

        End If

        ' All nine edge flags are reset on each release, so matches from an earlier drop never
        ' carry into this one. trg1, trg2 and trg3 mark which anchor case succeeded, the trd flags
        ' mark the second exercise row, and the trh flags mark the third.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own numbers for its g, d and b edges. Each is the fixed partner
        ' operand when a neighbour's edge number is paired with it; for example, an anchor's d
        ' number pairs with chiffre1g = 7.
        chiffre1g = 7
        chiffre1d = 5
        chiffre1b = 4


        ' First case: look for a placed tile that this one sits just to the right of. Only
        ' even-suffixed names (_2, _4, _6) for indexes 1 to 61 are scanned, which gives 183 names,
        ' each compared with every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed. A candidate must also lie above
                        ' socle1.Top minus one tile height (triangle1_1.Height), so a tile lower
                        ' than that is never used as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                            ' "triangle" is eight characters long, so Mid from position 9 keeps
                            ' the suffix: "triangle12_4" gives "coul12_4d". The code reads couleur
                            ' right after couleur_triangle, so the test below relies on that
                            ' routine having set couleur from couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap tolerance: the drop is accepted when this tile lies within 10
                            ' pixels, in both directions, of the spot 30 pixels to the right of
                            ' the candidate. For a candidate at Left 200, Top 100, a drop at Left
                            ' 236, Top 95 gives 236 - 230 = 6 and 95 - 100 = -5, both inside the
                            ' window.
                            If (triangle27_3.Top - ctrl.Top <= 10) And (triangle27_3.Top - ctrl.Top >= -10) And (triangle27_3.Left - (ctrl.Left + 30) <= 10) And (triangle27_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' Codes 1 and 4 are the ones accepted on a candidate's d edge. Any
                                ' other code rejects the drop at once, without trying the other
                                ' candidates.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage receives the same coul name through chiffre and
                                    ' supplies chiffred. That value is kept in chiffre2d as the
                                    ' anchor operand of exercise row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is moved to the exact grid spot, so the neighbour
                                    ' checks that follow can compare coordinates with plain
                                    ' equality instead of a tolerance.
                                    triangle27_3.Top = ctrl.Top
                                    triangle27_3.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, which is the same state
                                    ' the scans test on every other tile.
                                    triangle27_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A wrong colour sends the tile back to the triangle27_2
                                    ' position and leaves the handler, so no form opens and the
                                    ' counter does not change.
                                    triangle27_3.Top = triangle27_2.Top
                                    triangle27_3.Left = triangle27_2.Left : Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' Row 2 check: a placed tile exactly 30 pixels to the right, at the same Top, must show
        ' code 2 or 4 on its g edge. Its number goes to chiffre3g, and trd1 records that the row
        ' exists.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough because the tile has already been
                                ' snapped. A neighbour that is off by even one pixel is not
                                ' treated as adjacent and adds no row.
                                If (triangle27_3.Left + 30 = ctrl2.Left) And (triangle27_3.Top = ctrl2.Top) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is set by chiffrage from the g-suffixed name
                                        ' built just above.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with the wrong colour undoes the placement:
                                        ' the tile returns to the triangle27_2 spot and is enabled
                                        ' again, so it no longer counts as placed.
                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        triangle27_3.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' Row 3 check: a placed tile 53 pixels lower at the same Left must show code 3 or 4 on its
        ' h edge. Its number goes to chiffre4h and sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then



                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 is the vertical step between rows throughout this handler, as
                                ' 30 is the horizontal one.
                                If (triangle27_3.Top + 53 = ctrl3.Top) And (triangle27_3.Left = ctrl3.Left) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        triangle27_3.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' Overlap check: an odd-suffixed tile (_1, _3, _5) placed at exactly this tile's
        ' coordinates blocks the drop. This check runs even when no anchor was found; in that case
        ' it tests the unsnapped drop position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' triangle27_3 has an odd suffix itself and may already be disabled
                            ' here, so its own name is excluded; without that it would always
                            ' collide with itself.
                            If (triangle27_3.Top = ctrl4.Top) And (triangle27_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle27_3") Then
                                triangle27_3.Enabled = True
                                triangle27_3.Top = triangle27_2.Top
                                triangle27_3.Left = triangle27_2.Left

                                ' The handler returns here before any form is created, so an
                                ' overlapping drop shows no exercise.
                                triangle27_3.Enabled = True : Exit Sub

                            End If

                        End If
                    End If
                Next
            Next

        Next


        ' Builds the exercise window. Row 1 always pairs the anchor's d number with this tile's g
        ' number (7). operation picks the sign: 1 adds, 2 subtracts, 3 multiplies, 4 divides.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown for each accepted drop. Its fields
            ' are filled after Show, on the form that is already visible.
            Dim operationcalcul As New calculseul
            operationcalcul.Show()
            ' Addition keeps a fixed order: the anchor number first, then 7.
            If operation = 1 Then
                operationcalcul.chiffre1.Text = chiffre2d
                operationcalcul.chiffre2.Text = chiffre1g
                operationcalcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the expected answer is not
                ' negative. A tie falls to the Else branch, which puts chiffre1g first. With 9 and
                ' 7 the row reads "9 - 7"; with 3 and 7 it reads "7 - 3".
                If chiffre2d > chiffre1g Then
                    operationcalcul.chiffre1.Text = chiffre2d
                    operationcalcul.chiffre2.Text = chiffre1g
                Else
                    operationcalcul.chiffre1.Text = chiffre1g
                    operationcalcul.chiffre2.Text = chiffre2d

                End If
                operationcalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. That result only decides which factor is written first. Randomize reseeds
                ' the generator before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    operationcalcul.chiffre1.Text = chiffre2d
                    operationcalcul.chiffre2.Text = chiffre1g
                Else
                    operationcalcul.chiffre1.Text = chiffre1g
                    operationcalcul.chiffre2.Text = chiffre2d

                End If


                operationcalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. Nothing here checks
                ' that the larger value divides evenly by the smaller.
                If chiffre2d > chiffre1g Then
                    operationcalcul.chiffre1.Text = chiffre2d
                    operationcalcul.chiffre2.Text = chiffre1g
                Else
                    operationcalcul.chiffre1.Text = chiffre1g
                    operationcalcul.chiffre2.Text = chiffre2d

                End If
                operationcalcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. Its g number pairs with
            ' this tile's d number (5), with the same ordering rule for each operation as in row
            ' 1.
            If trd1 = 1 Then 'si le triangle est à 2 chiffres
                If operation = 1 Then
                    operationcalcul.chiffre3.Text = chiffre3g
                    operationcalcul.chiffre4.Text = chiffre1d
                    operationcalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        operationcalcul.chiffre3.Text = chiffre3g
                        operationcalcul.chiffre4.Text = chiffre1d
                    Else
                        operationcalcul.chiffre3.Text = chiffre1d
                        operationcalcul.chiffre4.Text = chiffre3g
                    End If
                    operationcalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        operationcalcul.chiffre3.Text = chiffre3g
                        operationcalcul.chiffre4.Text = chiffre1d
                    Else
                        operationcalcul.chiffre3.Text = chiffre1d
                        operationcalcul.chiffre4.Text = chiffre3g

                    End If
                    operationcalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        operationcalcul.chiffre3.Text = chiffre3g
                        operationcalcul.chiffre4.Text = chiffre1d
                    Else
                        operationcalcul.chiffre3.Text = chiffre1d
                        operationcalcul.chiffre4.Text = chiffre3g
                    End If
                    operationcalcul.signe2.Text = ":"

                End If
            End If

            ' Row 3 pairs the lower neighbour's h number with this tile's b number (4).
            If trh1 = 1 Then 'si le triangle est à 3 chiffres
                If operation = 1 Then
                    operationcalcul.chiffre5.Text = chiffre4h
                    operationcalcul.chiffre6.Text = chiffre1b
                    operationcalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        operationcalcul.chiffre5.Text = chiffre4h
                        operationcalcul.chiffre6.Text = chiffre1b
                    Else
                        operationcalcul.chiffre5.Text = chiffre1b
                        operationcalcul.chiffre6.Text = chiffre4h
                    End If
                    operationcalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        operationcalcul.chiffre5.Text = chiffre4h
                        operationcalcul.chiffre6.Text = chiffre1b
                    Else
                        operationcalcul.chiffre5.Text = chiffre1b
                        operationcalcul.chiffre6.Text = chiffre4h

                    End If
                    operationcalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        operationcalcul.chiffre5.Text = chiffre4h
                        operationcalcul.chiffre6.Text = chiffre1b
                    Else
                        operationcalcul.chiffre5.Text = chiffre1b
                        operationcalcul.chiffre6.Text = chiffre4h
                    End If
                    operationcalcul.signe3.Text = ":"

                End If
            End If

            ' A row with no neighbour shows "/" in its operands and answer box, and the box is
            ' disabled, so only matched edges ask for a result.
            If trd1 = 0 Then
                operationcalcul.chiffre3.Text = "/"
                operationcalcul.chiffre4.Text = "/"
                operationcalcul.resultat2.Text = "/"
                operationcalcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                operationcalcul.chiffre5.Text = "/"
                operationcalcul.chiffre6.Text = "/"
                operationcalcul.resultat3.Text = "/"
                operationcalcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row 1 is the only exercise.
            If trd1 = 0 And trh1 = 0 Then
                operationcalcul.total.Text = "/"
                operationcalcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of a used row gets a "nombrechiffre x"
            ' prefix label. m1 and m2 belong to row 1, m3 and m4 to row 2, and m5 and m6 to row 3.
            If chiffremultiple = 1 Then
                operationcalcul.m1.Text = nombrechiffre & " x"
                operationcalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    operationcalcul.m3.Text = nombrechiffre & " x"
                    operationcalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    operationcalcul.m5.Text = nombrechiffre & " x"
                    operationcalcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second case, tried only when no anchor was found on the left. The tile is now matched
        ' against a placed tile about 30 pixels to its right, within the same 10-pixel window, and
        ' that tile's g edge must show code 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For a candidate at Left 200, a tile at Left 165 gives 165 - 170
                                ' = -5, which is inside the window, so the tile snaps to Left 170.
                                If (triangle27_3.Top - ctrl.Top <= 10) And (triangle27_3.Top - ctrl.Top >= -10) And (triangle27_3.Left - (ctrl.Left - 30) <= 10) And (triangle27_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g number becomes row 1's anchor operand for
                                        ' this case.
                                        chiffre2g = chiffreg
                                        triangle27_3.Top = ctrl.Top
                                        triangle27_3.Left = ctrl.Left - 30
                                        triangle27_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this case. It is a form-level
                                        ' field that this handler does not read back.
                                        gauche = 1
                                    Else
                                        triangle27_3.Top = triangle27_2.Top
                                        ' As in the first case, a wrong colour on the anchor
                                        ' returns the tile and ends the handler.
                                        triangle27_3.Left = triangle27_2.Left : Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' With the anchor on the right, row 2 looks for a placed tile 30 pixels further left
            ' whose d edge shows code 1 or 4. Its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle27_3.Left - 30 = ctrl2.Left) And (triangle27_3.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            ' The lower-neighbour check is the same as in the first case and writes to the same
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle27_3.Top + 53 = ctrl3.Top) And (triangle27_3.Left = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' Same overlap test as after the first case, now at the position chosen by the second
            ' case.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If (triangle27_3.Top = ctrl4.Top) And (triangle27_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle27_3") Then
                                    triangle27_3.Enabled = True
                                    triangle27_3.Top = triangle27_2.Top
                                    triangle27_3.Left = triangle27_2.Left

                                    triangle27_3.Enabled = True : Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next

            Next

            ' The exercises mirror the first case with the sides swapped. Row 1 pairs the anchor's
            ' g number with this tile's d number (5), and row 2 pairs the left neighbour's d
            ' number with this tile's g number (7).
            If trg2 = 1 Then
                Dim operationcalcul As New calculseul
                operationcalcul.Show()
                If operation = 1 Then
                    operationcalcul.chiffre1.Text = chiffre2g
                    operationcalcul.chiffre2.Text = chiffre1d
                    operationcalcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first for subtraction; on a tie, chiffre1d is written first.
                    If chiffre2g > chiffre1d Then
                        operationcalcul.chiffre1.Text = chiffre2g
                        operationcalcul.chiffre2.Text = chiffre1d
                    Else
                        operationcalcul.chiffre1.Text = chiffre1d
                        operationcalcul.chiffre2.Text = chiffre2g

                    End If
                    operationcalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same one-in-two draw as in the first case, choosing which factor is shown
                    ' first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        operationcalcul.chiffre1.Text = chiffre2g
                        operationcalcul.chiffre2.Text = chiffre1d
                    Else
                        operationcalcul.chiffre1.Text = chiffre1d
                        operationcalcul.chiffre2.Text = chiffre2g

                    End If


                    operationcalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        operationcalcul.chiffre1.Text = chiffre2g
                        operationcalcul.chiffre2.Text = chiffre1d
                    Else
                        operationcalcul.chiffre1.Text = chiffre1d
                        operationcalcul.chiffre2.Text = chiffre2g

                    End If
                    operationcalcul.signe1.Text = ":"
                End If

                ' Row 2 in this case uses chiffre3d against chiffre1g, following the same ordering
                ' rules.
                If trd2 = 1 Then 'si le triangle est à 2 chiffres
                    If operation = 1 Then
                        operationcalcul.chiffre3.Text = chiffre3d
                        operationcalcul.chiffre4.Text = chiffre1g
                        operationcalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            operationcalcul.chiffre3.Text = chiffre3d
                            operationcalcul.chiffre4.Text = chiffre1g
                        Else
                            operationcalcul.chiffre3.Text = chiffre1g
                            operationcalcul.chiffre4.Text = chiffre3d
                        End If
                        operationcalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            operationcalcul.chiffre3.Text = chiffre3d
                            operationcalcul.chiffre4.Text = chiffre1g
                        Else
                            operationcalcul.chiffre3.Text = chiffre1g
                            operationcalcul.chiffre4.Text = chiffre3d

                        End If
                        operationcalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            operationcalcul.chiffre3.Text = chiffre3d
                            operationcalcul.chiffre4.Text = chiffre1g
                        Else
                            operationcalcul.chiffre3.Text = chiffre1g
                            operationcalcul.chiffre4.Text = chiffre3d
                        End If
                        operationcalcul.signe2.Text = ":"

                    End If
                End If
                ' Row 3 pairs chiffre4h with this tile's b number (4), as in the first case.
                If trh2 = 1 Then 'si le triangle est à 3 chiffres
                    If operation = 1 Then
                        operationcalcul.chiffre5.Text = chiffre4h
                        operationcalcul.chiffre6.Text = chiffre1b
                        operationcalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            operationcalcul.chiffre5.Text = chiffre4h
                            operationcalcul.chiffre6.Text = chiffre1b
                        Else
                            operationcalcul.chiffre5.Text = chiffre1b
                            operationcalcul.chiffre6.Text = chiffre4h
                        End If
                        operationcalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            operationcalcul.chiffre5.Text = chiffre4h
                            operationcalcul.chiffre6.Text = chiffre1b
                        Else
                            operationcalcul.chiffre5.Text = chiffre1b
                            operationcalcul.chiffre6.Text = chiffre4h

                        End If
                        operationcalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            operationcalcul.chiffre5.Text = chiffre4h
                            operationcalcul.chiffre6.Text = chiffre1b
                        Else
                            operationcalcul.chiffre5.Text = chiffre1b
                            operationcalcul.chiffre6.Text = chiffre4h
                        End If
                        operationcalcul.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour are shown as "/" and disabled, exactly as in the first
                ' case.
                If trd2 = 0 Then
                    operationcalcul.chiffre3.Text = "/"
                    operationcalcul.chiffre4.Text = "/"
                    operationcalcul.resultat2.Text = "/"
                    operationcalcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    operationcalcul.chiffre5.Text = "/"
                    operationcalcul.chiffre6.Text = "/"
                    operationcalcul.resultat3.Text = "/"
                    operationcalcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    operationcalcul.total.Text = "/"
                    operationcalcul.total.Enabled = False
                End If

                ' Prefix labels are applied only to the rows that are in use.
                If chiffremultiple = 1 Then
                    operationcalcul.m1.Text = nombrechiffre & " x"
                    operationcalcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        operationcalcul.m3.Text = nombrechiffre & " x"
                        operationcalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        operationcalcul.m5.Text = nombrechiffre & " x"
                        operationcalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' Third case, tried only when neither side anchor was found. The anchor must lie about 53
        ' pixels below this tile at about the same Left, with code 3 or 4 on its h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 near zero means this tile's Top is near
                                ' ctrl.Top - 53. For a candidate at Top 300, Left 120, a tile at
                                ' Top 250, Left 118 gives 3 and -2, so the tile snaps to Top 247,
                                ' Left 120.
                                If (triangle27_3.Top - ctrl.Top + 53 <= 10) And (triangle27_3.Top - ctrl.Top + 53 >= -10) And (triangle27_3.Left - ctrl.Left <= 10) And (triangle27_3.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's h number becomes row 1's anchor operand and
                                        ' is later paired with this tile's b number.
                                        chiffre2h = chiffreh
                                        triangle27_3.Top = ctrl.Top - 53
                                        triangle27_3.Left = ctrl.Left
                                        triangle27_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left : Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Row 2 in this case accepts a placed neighbour on either side. The first check is for
            ' a left neighbour at Left - 30 with code 1 or 4 on its d edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle27_3.Left - 30 = ctrl2.Left) And (triangle27_3.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            ' The second check is for a right neighbour at Left + 30 with code 2 or 4 on its g
            ' edge. Both checks set trd3, and a wrong colour on either side sends the tile back.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle27_3.Left + 30 = ctrl3.Left) And (triangle27_3.Top = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' Same overlap test, at the position chosen by the third case.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If (triangle27_3.Top = ctrl4.Top) And (triangle27_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle27_3") Then
                                    triangle27_3.Enabled = True
                                    triangle27_3.Top = triangle27_2.Top
                                    triangle27_3.Left = triangle27_2.Left

                                    triangle27_3.Enabled = True : Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next

            Next

            ' Row 1 pairs the anchor's h number with this tile's b number (4), using the same
            ' ordering rules per operation.
            If trg3 = 1 Then
                Dim operationcalcul As New calculseul
                operationcalcul.Show()
                If operation = 1 Then
                    operationcalcul.chiffre1.Text = chiffre2h
                    operationcalcul.chiffre2.Text = chiffre1b
                    operationcalcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        operationcalcul.chiffre1.Text = chiffre2h
                        operationcalcul.chiffre2.Text = chiffre1b
                    Else
                        operationcalcul.chiffre1.Text = chiffre1b
                        operationcalcul.chiffre2.Text = chiffre2h

                    End If
                    operationcalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' One-in-two draw for the factor order, as in the other cases.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        operationcalcul.chiffre1.Text = chiffre2h
                        operationcalcul.chiffre2.Text = chiffre1b
                    Else
                        operationcalcul.chiffre1.Text = chiffre1b
                        operationcalcul.chiffre2.Text = chiffre2h

                    End If


                    operationcalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        operationcalcul.chiffre1.Text = chiffre2h
                        operationcalcul.chiffre2.Text = chiffre1b
                    Else
                        operationcalcul.chiffre1.Text = chiffre1b
                        operationcalcul.chiffre2.Text = chiffre2h

                    End If
                    operationcalcul.signe1.Text = ":"
                End If

                ' When trd3 is set, row 2 pairs chiffre3d with this tile's g number (7).
                If trd3 = 1 Then 'si le triangle est à 2 chiffres
                    If operation = 1 Then
                        operationcalcul.chiffre3.Text = chiffre3d
                        operationcalcul.chiffre4.Text = chiffre1g
                        operationcalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            operationcalcul.chiffre3.Text = chiffre3d
                            operationcalcul.chiffre4.Text = chiffre1g
                        Else
                            operationcalcul.chiffre3.Text = chiffre1g
                            operationcalcul.chiffre4.Text = chiffre3d
                        End If
                        operationcalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            operationcalcul.chiffre3.Text = chiffre3d
                            operationcalcul.chiffre4.Text = chiffre1g
                        Else
                            operationcalcul.chiffre3.Text = chiffre1g
                            operationcalcul.chiffre4.Text = chiffre3d

                        End If
                        operationcalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            operationcalcul.chiffre3.Text = chiffre3d
                            operationcalcul.chiffre4.Text = chiffre1g
                        Else
                            operationcalcul.chiffre3.Text = chiffre1g
                            operationcalcul.chiffre4.Text = chiffre3d
                        End If
                        operationcalcul.signe2.Text = ":"

                    End If
                End If
                ' Row 3 uses chiffre4h against chiffre1b when trh3 is set.
                If trh3 = 1 Then 'si le triangle est à 3 chiffres
                    If operation = 1 Then
                        operationcalcul.chiffre5.Text = chiffre4h
                        operationcalcul.chiffre6.Text = chiffre1b
                        operationcalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            operationcalcul.chiffre5.Text = chiffre4h
                            operationcalcul.chiffre6.Text = chiffre1b
                        Else
                            operationcalcul.chiffre5.Text = chiffre1b
                            operationcalcul.chiffre6.Text = chiffre4h
                        End If
                        operationcalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            operationcalcul.chiffre5.Text = chiffre4h
                            operationcalcul.chiffre6.Text = chiffre1b
                        Else
                            operationcalcul.chiffre5.Text = chiffre1b
                            operationcalcul.chiffre6.Text = chiffre4h

                        End If
                        operationcalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            operationcalcul.chiffre5.Text = chiffre4h
                            operationcalcul.chiffre6.Text = chiffre1b
                        Else
                            operationcalcul.chiffre5.Text = chiffre1b
                            operationcalcul.chiffre6.Text = chiffre4h
                        End If
                        operationcalcul.signe3.Text = ":"

                    End If
                End If

                ' Unmatched rows are blanked with "/" and their answer boxes disabled, as in the
                ' other cases.
                If trd3 = 0 Then
                    operationcalcul.chiffre3.Text = "/"
                    operationcalcul.chiffre4.Text = "/"
                    operationcalcul.resultat2.Text = "/"
                    operationcalcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    operationcalcul.chiffre5.Text = "/"
                    operationcalcul.chiffre6.Text = "/"
                    operationcalcul.resultat3.Text = "/"
                    operationcalcul.resultat3.Enabled = False
                End If
                ' The total is disabled when neither extra row is present.
                If trd3 = 0 And trh3 = 0 Then
                    operationcalcul.total.Text = "/"
                    operationcalcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    operationcalcul.m1.Text = nombrechiffre & " x"
                    operationcalcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        operationcalcul.m3.Text = nombrechiffre & " x"
                        operationcalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        operationcalcul.m5.Text = nombrechiffre & " x"
                        operationcalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' compteurtriangle counts accepted drops. It rises by one only when some anchor case
        ' succeeded, and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no case found an anchor, the tile goes back to the triangle27_2 position. This
        ' handler did not disable it on this path, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_3.Top = triangle27_2.Top
            triangle27_3.Left = triangle27_2.Left
        End If

    End Sub

End Class
