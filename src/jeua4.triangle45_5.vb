' Handles the release of the triangle45_5 tile over Panel1 and decides whether it snaps into place
' next to tiles already placed. Placed tiles are those with Enabled = False, and the handler
' searches them by building names such as "triangle12_4". It tries three anchor positions in turn:
' to the right of a placed tile, then to the left, then above. A colour test through
' couleur_triangle and a number read through chiffrage must pass for each anchor and neighbour. A
' colour mismatch or an overlap sends the tile back to triangle45_2's coordinates. A successful
' snap opens a calculseul form with one to three number pairs and increments the placement
' counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release of triangle45_5. The right button returns early. Any other
    ''' release runs the whole placement pass. The pass communicates with couleur_triangle and
    ''' chiffrage only through form-level fields: it sets couleur1 or chiffre before each call and
    ''' reads couleur, chiffreg, chiffred or chiffreh right after, so each value must be copied out
    ''' before the next call overwrites it.
    ''' </summary>
    Private Sub triangle45_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_5.MouseUpEvent


        ' The right button swaps this tile for triangle45_6 and brings that one to the front. The
        ' placement checks below do not run.
        If e.button = 2 Then
            triangle45_5.Visible = False
            triangle45_6.Visible = True
            triangle45_6.BringToFront()
            Exit Sub

        End If
        ' Only the left button clears the drag flag that the move handlers share. A middle-button
        ' release leaves _mouseDown untouched but still runs every placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The tr flags are form-level fields and would otherwise keep the results of the previous
        ' drop, so they are cleared first. The three chiffre1 values are this tile's own numbers.
        ' 8 is paired with the anchor's number in the first row, and each 2 is paired with a side
        ' or lower neighbour's number.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0 : chiffre1g = 8 : chiffre1d = 2 : chiffre1b = 2

        ' First attempt: the tile is placed to the right of an anchor. Names are built for
        ' suffixes 1 to 61 and 2, 4, 6, which gives 183 names. Each name is compared against every
        ' control in Panel1, and names with no matching control simply produce no hit.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only already placed tiles that sit above the base qualify as anchors.
                        ' For example, with socle1.Top at 600 and triangle1_1.Height at 53, an
                        ' anchor needs a Top below 547.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid$ from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest. For example, "triangle12_4" gives "12_4", so couleur1
                            ' becomes "coul12_4d". A length of 12 is enough to take the whole
                            ' remainder.
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to be set
                            ' first.
                            couleur_triangle()
                            ' Snaps within 10 pixels each way of a spot 30 pixels right of the
                            ' anchor. For example, with the anchor at Left 200 and Top 100, a drop
                            ' at Left 236 and Top 95 gives 236 - 230 = 6 and 95 - 100 = -5, both
                            ' inside the window. A drop at Left 245 gives 15 and is ignored.
                            If triangle45_5.Top - ctrl.Top <= 10 And triangle45_5.Top - ctrl.Top >= -10 And (triangle45_5.Left - (ctrl.Left + 30) <= 10 And triangle45_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' On this edge only colour codes 2 and 4 are accepted. Any other
                                ' code next to a close enough anchor rejects the whole drop, even
                                ' if another anchor could have matched.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre uses the same key as couleur1, so the number is read
                                    ' for the same edge whose colour was just tested. chiffred is
                                    ' copied to chiffre2d before any further chiffrage call can
                                    ' overwrite it.
                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The position is set exactly, not left within the 10-pixel
                                    ' tolerance. The neighbour stages below compare with exact
                                    ' equality and depend on this.
                                    triangle45_5.Top = ctrl.Top
                                    triangle45_5.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. From now on it can serve
                                    ' as an anchor for other tiles, which is also why the overlap
                                    ' scan below has to exclude it by name.
                                    triangle45_5.Enabled = False

                                    ' The scan does not stop at the first accepted anchor. A later
                                    ' anchor inside the window overwrites chiffre2d and the
                                    ' position.
                                    trg1 = 1

                                Else
                                    ' Rejected: the tile goes back to triangle45_2's coordinates.
                                    ' No form opens, the counter does not change, and the overlap
                                    ' check is skipped.
                                    triangle45_5.Top = triangle45_2.Top
                                    triangle45_5.Left = triangle45_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second stage, reached only after an anchor was accepted. It looks for a placed tile
        ' exactly 30 pixels to the right at the same Top, which works because the tile was just
        ' snapped to exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's key ends in "g", and this edge accepts only
                                ' colour codes 1 and 4. Its number goes to chiffre3g and fills the
                                ' second row of the form.
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle45_5.Left + 30 = ctrl2.Left And triangle45_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        ' The tile was disabled when it snapped in stage one, so
                                        ' it is re-enabled on rejection. Otherwise it would stay
                                        ' marked as placed at its home position and could act as
                                        ' an anchor there.
                                        triangle45_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third stage: a placed tile exactly 53 pixels lower at the same Left, using its "h" key.
        ' Its number goes to chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle45_5.Top + 53 = ctrl3.Top And triangle45_5.Left = ctrl3.Left Then
                                    ' Any of the codes 1 to 4 is accepted here. A colour code
                                    ' outside that range rejects the drop and re-enables the tile.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        triangle45_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the odd-suffixed names. A placed tile at exactly the same Top and
        ' Left rejects the drop. It runs even when no anchor matched, and the name test is needed
        ' because triangle45_5 has an odd suffix and is itself disabled after a snap.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle45_5.Top = ctrl4.Top And triangle45_5.Left = ctrl4.Left And ctrl4.Name <> "triangle45_5" Then
                                triangle45_5.Enabled = True
                                triangle45_5.Top = triangle45_2.Top
                                triangle45_5.Left = triangle45_2.Left
                                triangle45_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form is built only for a right-side anchor. Row one pairs chiffre2d with 8, row two
        ' pairs chiffre3g with 2, and row three pairs chiffre4h with 2.
        If trg1 = 1 Then
            Dim calcul As calculseul

            calcul = New calculseul

            ' Show does not block, so the handler keeps running and fills the fields of the form
            ' that is already on screen.
            calcul.Show()


            ' operation selects the sign and the order for every row: 1 is "+", 2 is "-", 3 is "x"
            ' and 4 is ":". Any other value leaves the row's fields and sign as the form created
            ' them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. For example, with chiffre2d at 5
                ' against chiffre1g's 8, the row reads 8 - 5. Equal values fall into the Else
                ' branch and take the same order either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd + 1) is 1
                ' or 2. For example, 0.7 gives Int(2.4) = 2, which puts this tile's number first
                ' in the product.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"


            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so the dividend is
                ' never the smaller number.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row is filled only when the right neighbour was found.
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
                    mul = Int((2 * Rnd()) + 1)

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

            ' The third row is filled only when a tile was found 53 pixels lower.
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
                    mul = Int((2 * Rnd()) + 1)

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

            ' Rows with no neighbour get "/" in every field, and their result boxes are disabled
            ' so nothing can be entered.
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

            ' The total stays usable as long as at least one extra row is present. With only the
            ' first row it is marked and disabled like the empty rows.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each row in use gets nombrechiffre as a multiplier label
            ' on both operands. Unused rows keep their labels unchanged.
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

        ' Second attempt, reached only when no right-side anchor was accepted. It mirrors the
        ' first attempt: the tile is placed 30 pixels to the left of an anchor, and the anchor's
        ' "g" key is tested instead of "d".
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' With the anchor at Left 200, the target is Left 170. A drop at
                                ' Left 163 gives 163 - 170 = -7, which is inside the 10-pixel
                                ' window.
                                If triangle45_5.Top - ctrl.Top <= 10 And triangle45_5.Top - ctrl.Top >= -10 And triangle45_5.Left - (ctrl.Left - 30) <= 10 And triangle45_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only colour codes 1 and 4 are accepted on this edge, and the
                                    ' anchor's number goes to chiffre2g.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_5.Top = ctrl.Top
                                        triangle45_5.Left = ctrl.Left - 30
                                        triangle45_5.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only on this path. It is never cleared in
                                        ' this handler.
                                        gauche = 1

                                    Else
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a placed tile exactly 30 pixels further left at the same Top. Its "d" key
            ' must give colour code 2 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle45_5.Left - 30 = ctrl2.Left And triangle45_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same lower-neighbour test as in the first attempt, recorded in trh2. It also writes
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle45_5.Top + 53 = ctrl3.Top And triangle45_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap scan is repeated because this attempt may have moved the tile to a new
            ' spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_5.Top = ctrl4.Top And triangle45_5.Left = ctrl4.Left And ctrl4.Name <> "triangle45_5" Then
                                    triangle45_5.Enabled = True
                                    triangle45_5.Top = triangle45_2.Top
                                    triangle45_5.Left = triangle45_2.Left
                                    triangle45_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs chiffre2g with 2, row two pairs chiffre3d with 8, and row three pairs
            ' chiffre4h with 2. The sign and ordering rules are the same as in the first form.
            If trg2 = 1 Then
                Dim calcul2 As calculseul

                calcul2 = New calculseul

                calcul2.Show()


                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first for subtraction. For example, chiffre2g at 7 against
                    ' chiffre1d's 2 gives 7 - 2.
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
                    mul = Int((2 * Rnd()) + 1)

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
                        mul = Int((2 * Rnd()) + 1)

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
                        mul = Int((2 * Rnd()) + 1)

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

        ' Third attempt, reached only when neither side anchor was accepted. The tile sits 53
        ' pixels above a placed tile at the same Left, and the anchor's "h" key is tested.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' With the anchor at Top 300, the target Top is 247. A drop at Top
                                ' 250 gives 250 - 300 + 53 = 3, which is inside the window.
                                If triangle45_5.Top - ctrl.Top + 53 <= 10 And triangle45_5.Top - ctrl.Top + 53 >= -10 And triangle45_5.Left - ctrl.Left <= 10 And triangle45_5.Left - ctrl.Left >= -10 Then
                                    ' Any of the codes 1 to 4 accepts the anchor, and its number
                                    ' goes to chiffre2h for row one.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snaps exactly 53 pixels above the anchor so the
                                        ' neighbour stages can use exact equality.
                                        triangle45_5.Top = ctrl.Top - 53
                                        triangle45_5.Left = ctrl.Left
                                        triangle45_5.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a placed tile exactly 30 pixels to the left. Its "d" key must give code 2
            ' or 4, and the stage sets trd3 and chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle45_5.Left - 30 = ctrl2.Left And triangle45_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for a placed tile exactly 30 pixels to the right. Its "g" key must give code 1
            ' or 4, and it stores chiffre3g while setting the same trd3 flag as the previous
            ' stage.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle45_5.Left + 30 = ctrl3.Left And triangle45_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap scan for the spot chosen by this attempt. It has the same self-exclusion as
            ' the earlier scans.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_5.Top = ctrl4.Top And triangle45_5.Left = ctrl4.Left And ctrl4.Name <> "triangle45_5" Then
                                    triangle45_5.Enabled = True
                                    triangle45_5.Top = triangle45_2.Top
                                    triangle45_5.Left = triangle45_2.Left
                                    triangle45_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs the anchor's chiffre2h with 2, and row two pairs chiffre3d with 8. The
            ' sign and ordering rules are the same as in the other forms.
            If trg3 = 1 Then
                Dim calcul3 As calculseul

                calcul3 = New calculseul

                calcul3.Show()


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
                    mul = Int((2 * Rnd()) + 1)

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
                        mul = Int((2 * Rnd()) + 1)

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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Empty rows are marked with "/" and disabled, exactly as in the other two forms.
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

        ' Counts one placement per successful drop, however many neighbours matched. The label
        ' shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor accepted the tile. No stage disabled it, so it goes back to triangle45_2's
        ' coordinates and can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_5.Top = triangle45_2.Top
            triangle45_5.Left = triangle45_2.Left
        End If

    End Sub
End Class
