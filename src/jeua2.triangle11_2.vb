' Handles the release of tile triangle11_2 on Panel1. A right-button release swaps it for
' triangle11_3; any other release tries to attach it to an already placed (disabled) tile, first
' on that tile's right, then on its left, then below it, moving on only while no anchor has
' matched. Each attempt checks edge colours and reads edge numbers through couleur_triangle and
' chiffrage, which take their inputs and give their answers through shared form fields. It then
' checks side neighbours and exact overlaps. An accepted drop opens a calculseul window and
' increments the counter; a rejected drop sends the tile back to triangle11_1's position.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse-up over the tile, whether or not it moved, so a plain click in place
    ''' still walks the whole placement search and ends in the final reset unless an anchor happens
    ''' to match.
    ''' </summary>
    Private Sub triangle11_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_2.MouseUpEvent


        ' Button 2 swaps this tile for triangle11_3. The handler leaves here, so the placement
        ' checks below do not run for triangle11_2 after it has been hidden.
        If e.button = 2 Then
            triangle11_2.Visible = False
            triangle11_3.Visible = True
            ' BringToFront keeps the swapped-in tile above any overlapping controls on the panel
            ' so it is visible and can be grabbed next.
            triangle11_3.BringToFront()
            Exit Sub
        End If

        ' Button 1 ends the drag tracked by the shared _mouseDown flag; a release with any other
        ' button except 2 skips this but still runs the placement search below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are form-level fields, so they are cleared first to drop values left by
        ' an earlier release. trgN marks that attempt N found an anchor; trdN and trhN mark that
        ' its second and third contacts matched, which decides whether rows two and three of the
        ' window are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own fixed edge numbers. Each is paired with the number on the neighbour edge
        ' it touches: chiffre1g with a tile on its left, chiffre1d with a tile on its right,
        ' chiffre1h with a tile 53 pixels above it.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 1


        ' First attempt: find a placed tile that this one sits to the right of. Only odd suffixes
        ' 1, 3 and 5 are tried for row numbers 1 to 61, and each name is found by scanning every
        ' control in Panel1, so this costs 183 full passes over the panel.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled is how placed tiles are recognised here. The height test lets
                        ' the tile attach only while its top is at least one tile height, taken
                        ' from triangle1_1, above socle1's top.
                        If ctrl.Enabled = False And triangle11_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight-letter prefix "triangle". For
                            ' example, "triangle61_5" gives "61_5", so couleur1 becomes
                            ' "coul61_5d", naming the candidate's right edge. A length of 12
                            ' simply runs past the end of the string. couleur_triangle reads
                            ' couleur1, and the test below reads couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels each way of the slot 30 pixels right
                            ' of the candidate. Example: candidate at Left 100, Top 200 and tile
                            ' released at Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5,
                            ' both in range, so the tile snaps to Left 130, Top 200.
                            If triangle11_2.Top - ctrl.Top <= 10 And triangle11_2.Top - ctrl.Top >= -10 And triangle11_2.Left - (ctrl.Left + 30) <= 10 And triangle11_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colours 2 and 4 are accepted on the candidate's right edge.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage takes its input from chiffre and leaves the
                                    ' right-edge number in chiffred, so the assignment to chiffre
                                    ' must come before the call; the value is kept as chiffre2d
                                    ' for row one.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle11_2.Top = ctrl.Top
                                    triangle11_2.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is the same test
                                    ' this handler applies to candidates.
                                    triangle11_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour on an anchor ends the whole handler, so the
                                    ' left and lower attempts are never tried for this drop and no
                                    ' window is opened.
                                    triangle11_2.Top = triangle11_1.Top
                                    triangle11_2.Left = triangle11_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' Second contact for the first attempt: a placed tile exactly 30 pixels further right at
        ' the same Top. Exact equality is enough here because the tile was just snapped to an
        ' exact offset from its anchor.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's left edge (suffix g) faces this tile's right
                                ' edge, so its number, kept as chiffre3g, is paired with
                                ' chiffre1d.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle11_2.Left + 30 = ctrl2.Left And triangle11_2.Top = ctrl2.Top Then
                                    ' Colours 3 and 4 are accepted on a left edge. A mismatch
                                    ' sends the tile home and re-enables it, undoing the Enabled =
                                    ' False set by the snap, and leaves before the window or
                                    ' counter are touched.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        triangle11_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Third contact for the first attempt: a placed tile exactly 53 pixels higher at the same
        ' Left, tested by its lower edge (suffix b) with colours 1 or 4. Its number is paired with
        ' chiffre1h in row three.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle11_2.Top - 53 = ctrl3.Top And triangle11_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        triangle11_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Overlap check, run whether or not the first attempt found an anchor. Any disabled tile
        ' with even suffix 2, 4 or 6 at exactly the same Top and Left cancels the drop. The name
        ' test skips this tile, which is itself disabled once snapped. Because this runs before
        ' the window opens, a cancelled drop shows no calculation and is not counted.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            If triangle11_2.Top = ctrl4.Top And triangle11_2.Left = ctrl4.Left And ctrl4.Name <> "triangle11_2" Then
                                triangle11_2.Enabled = True
                                triangle11_2.Top = triangle11_1.Top
                                triangle11_2.Left = triangle11_1.Left
                                triangle11_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If


                Next

            Next
        Next
        ' Window for the first attempt. Row one pairs the anchor's right-edge number chiffre2d
        ' with this tile's left number chiffre1g.
        If trg1 = 1 Then
            Dim a1 As New calculseul
            ' Show is modeless, so the handler keeps running and the fields filled below appear in
            ' the already visible window.
            a1.Show()
            ' operation chooses the sign. Addition keeps a fixed order. Subtraction and division
            ' put the value that compares greater first, so with chiffre2d = 3 and chiffre1g = 5
            ' the row reads 5 - 3. Multiplication orders the pair at random.
            If operation = 1 Then
                a1.chiffre1.Text = chiffre2d
                a1.chiffre2.Text = chiffre1g
                a1.signe1.Text = "+"

            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If

                a1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal odds.
                ' A 1 keeps the neighbour's number first and a 2 swaps the pair. Randomize reseeds
                ' from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If
                a1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If
                a1.signe1.Text = ":"
            End If

            ' Row two is filled only when the right-hand contact matched. It pairs chiffre3g with
            ' chiffre1d under the same ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    a1.chiffre3.Text = chiffre3g
                    a1.chiffre4.Text = chiffre1d
                    a1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If

                    a1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If
                    a1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If
                    a1.signe2.Text = ":"
                End If
            End If


            ' Row three is filled only when the upper contact matched, and pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    a1.chiffre5.Text = chiffre4b
                    a1.chiffre6.Text = chiffre1h
                    a1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        a1.chiffre5.Text = chiffre4b
                        a1.chiffre6.Text = chiffre1h
                    Else
                        a1.chiffre5.Text = chiffre1h
                        a1.chiffre6.Text = chiffre4b
                    End If

                    a1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a1.chiffre5.Text = chiffre4b
                        a1.chiffre6.Text = chiffre1h
                    Else
                        a1.chiffre5.Text = chiffre1h
                        a1.chiffre6.Text = chiffre4b
                    End If
                    a1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        a1.chiffre5.Text = chiffre4b
                        a1.chiffre6.Text = chiffre1h
                    Else
                        a1.chiffre5.Text = chiffre1h
                        a1.chiffre6.Text = chiffre4b
                    End If
                    a1.signe3.Text = ":"
                End If
            End If

            ' A row with no contact shows slashes, and its answer box is disabled (0 converts to
            ' False), so only rows backed by a real contact can be answered.
            If trd1 = 0 Then

                a1.chiffre3.Text = "/"
                a1.chiffre4.Text = "/"
                a1.resultat2.Text = "/"
                a1.resultat2.Enabled = 0
            End If
            If trh1 = 0 Then

                a1.chiffre5.Text = "/"
                a1.chiffre6.Text = "/"
                a1.resultat3.Text = "/"
                a1.resultat3.Enabled = 0

            End If
            ' With neither extra row present, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                a1.total.Text = "/"
                a1.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, each filled row gets a multiplier label built from
            ' nombrechiffre; for example, 3 gives "3 x". Rows shown as slashes keep their labels
            ' unchanged.
            If chiffremultiple = 1 Then
                a1.m1.Text = nombrechiffre & " x"
                a1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    a1.m3.Text = nombrechiffre & " x"
                    a1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    a1.m5.Text = nombrechiffre & " x"
                    a1.m6.Text = nombrechiffre & " x"
                End If


            End If

        End If


        ' Second attempt, tried only when the first found no anchor: the tile attaches on the left
        ' of a placed tile, matched through that tile's left edge (suffix g) with colours 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle11_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same 10-pixel window, centred 30 pixels left of the
                                ' candidate. Example: candidate at Left 100, Top 200 and tile at
                                ' Left 62, Top 204 give 62 - 70 = -8 and 204 - 200 = 4, so the
                                ' tile snaps to Left 70, Top 200.
                                If triangle11_2.Top - ctrl.Top <= 10 And triangle11_2.Top - ctrl.Top >= -10 And triangle11_2.Left - (ctrl.Left - 30) <= 10 And triangle11_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        ' The anchor's left-edge number becomes chiffre2g and is
                                        ' paired with this tile's right number chiffre1d in row
                                        ' one.
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle11_2.Top = ctrl.Top
                                        triangle11_2.Left = ctrl.Left - 30
                                        triangle11_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is a form-level field; this handler sets it on
                                        ' this path and no other.
                                        gauche = 1
                                    Else
                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        ' As in the first attempt, a colour mismatch here ends the
                                        ' handler before the lower attempt can run.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' The next contact sits exactly 30 pixels to the left of this tile. Its right edge
            ' (suffix d, colours 2 or 4) faces this tile's left edge, so its number chiffre3d goes
            ' with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle11_2.Left - 30 = ctrl2.Left And triangle11_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' As before, a tile exactly 53 pixels higher is tested by its lower edge, and its
            ' number pairs with chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle11_2.Top - 53 = ctrl3.Top And triangle11_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The overlap check repeats because the second snap may have just moved the tile. It
            ' also runs when no anchor matched, and an exact overlap then sends the tile home
            ' before the third attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle11_2.Top = ctrl4.Top And triangle11_2.Left = ctrl4.Left And ctrl4.Name <> "triangle11_2" Then
                                    triangle11_2.Enabled = True
                                    triangle11_2.Top = triangle11_1.Top
                                    triangle11_2.Left = triangle11_1.Left
                                    triangle11_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If


                    Next

                Next
            Next
            If trg2 = 1 Then
                ' A new calculseul instance is created for each accepted drop, so windows from
                ' earlier drops can stay open alongside it.
                Dim a2 As New calculseul
                a2.Show()
                ' Rows here are the anchor's left edge against chiffre1d, the left neighbour's
                ' right edge against chiffre1g, and the upper tile's lower edge against chiffre1h.
                If operation = 1 Then
                    a2.chiffre1.Text = chiffre2g
                    a2.chiffre2.Text = chiffre1d
                    a2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        a2.chiffre1.Text = chiffre2g
                        a2.chiffre2.Text = chiffre1d
                    Else
                        a2.chiffre1.Text = chiffre1d
                        a2.chiffre2.Text = chiffre2g
                    End If

                    a2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a2.chiffre1.Text = chiffre2g
                        a2.chiffre2.Text = chiffre1d
                    Else
                        a2.chiffre1.Text = chiffre1d
                        a2.chiffre2.Text = chiffre2g
                    End If
                    a2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        a2.chiffre1.Text = chiffre2g
                        a2.chiffre2.Text = chiffre1d
                    Else
                        a2.chiffre1.Text = chiffre1d
                        a2.chiffre2.Text = chiffre2g
                    End If
                    a2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        a2.chiffre3.Text = chiffre3d
                        a2.chiffre4.Text = chiffre1g
                        a2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            a2.chiffre3.Text = chiffre3d
                            a2.chiffre4.Text = chiffre1g
                        Else
                            a2.chiffre3.Text = chiffre1g
                            a2.chiffre4.Text = chiffre3d
                        End If

                        a2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            a2.chiffre3.Text = chiffre3d
                            a2.chiffre4.Text = chiffre1g
                        Else
                            a2.chiffre3.Text = chiffre1g
                            a2.chiffre4.Text = chiffre3d
                        End If
                        a2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            a2.chiffre3.Text = chiffre3d
                            a2.chiffre4.Text = chiffre1g
                        Else
                            a2.chiffre3.Text = chiffre1g
                            a2.chiffre4.Text = chiffre3d
                        End If
                        a2.signe2.Text = ":"
                    End If
                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        a2.chiffre5.Text = chiffre4b
                        a2.chiffre6.Text = chiffre1h
                        a2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            a2.chiffre5.Text = chiffre4b
                            a2.chiffre6.Text = chiffre1h
                        Else
                            a2.chiffre5.Text = chiffre1h
                            a2.chiffre6.Text = chiffre4b
                        End If

                        a2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            a2.chiffre5.Text = chiffre4b
                            a2.chiffre6.Text = chiffre1h
                        Else
                            a2.chiffre5.Text = chiffre1h
                            a2.chiffre6.Text = chiffre4b
                        End If
                        a2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            a2.chiffre5.Text = chiffre4b
                            a2.chiffre6.Text = chiffre1h
                        Else
                            a2.chiffre5.Text = chiffre1h
                            a2.chiffre6.Text = chiffre4b
                        End If
                        a2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then

                    a2.chiffre3.Text = "/"
                    a2.chiffre4.Text = "/"
                    a2.resultat2.Text = "/"
                    a2.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then

                    a2.chiffre5.Text = "/"
                    a2.chiffre6.Text = "/"
                    a2.resultat3.Text = "/"
                    a2.resultat3.Enabled = 0

                End If
                If trd2 = 0 And trh2 = 0 Then
                    a2.total.Text = "/"
                    a2.total.Enabled = 0
                End If
                ' Multiplier labels follow the same rule as in the first window: row one always,
                ' rows two and three only when their contact matched.
                If chiffremultiple = 1 Then
                    a2.m1.Text = nombrechiffre & " x"
                    a2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        a2.m3.Text = nombrechiffre & " x"
                        a2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        a2.m5.Text = nombrechiffre & " x"
                        a2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If


        End If
        ' Third attempt, only when neither side attachment happened: the tile goes below a placed
        ' tile, matched through that tile's lower edge (suffix b) with colours 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle11_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the candidate. Example:
                                ' candidate at Top 200, Left 100 and tile at Top 250, Left 107
                                ' give 250 - 200 - 53 = -3 and 7, so the tile snaps to Top 253,
                                ' Left 100.
                                If triangle11_2.Top - ctrl.Top - 53 <= 10 And triangle11_2.Top - ctrl.Top - 53 >= -10 And triangle11_2.Left - ctrl.Left <= 10 And triangle11_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        ' The anchor's lower-edge number is kept as chiffre2b and
                                        ' paired with chiffre1h in row one.
                                        chiffre2b = chiffreb
                                        triangle11_2.Top = ctrl.Top + 53
                                        triangle11_2.Left = ctrl.Left
                                        triangle11_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        ' This mismatch also leaves the handler, so the final
                                        ' reset below is not needed for this path.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Side contacts of the lowered tile: the one exactly 30 pixels left is tested by its
            ' right edge and fills row two through trd3, paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle11_2.Left - 30 = ctrl2.Left And triangle11_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The one exactly 30 pixels right is tested by its left edge and fills row three. Here
            ' trh3 marks this right-hand contact rather than a tile above, and its number
            ' chiffre4g pairs with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle11_2.Left + 30 = ctrl3.Left And triangle11_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Overlap check for the third attempt, applied to the snapped or unsnapped position
            ' alike.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle11_2.Top = ctrl4.Top And triangle11_2.Left = ctrl4.Left And ctrl4.Name <> "triangle11_2" Then
                                    triangle11_2.Enabled = True
                                    triangle11_2.Top = triangle11_1.Top
                                    triangle11_2.Left = triangle11_1.Left
                                    triangle11_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If


                    Next

                Next
            Next

            ' Window for the third attempt, with rows in the order upper anchor, left neighbour,
            ' right neighbour.
            If trg3 = 1 Then
                Dim a3 As New calculseul
                a3.Show()
                If operation = 1 Then
                    a3.chiffre1.Text = chiffre2b
                    a3.chiffre2.Text = chiffre1h
                    a3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        a3.chiffre1.Text = chiffre2b
                        a3.chiffre2.Text = chiffre1h
                    Else
                        a3.chiffre1.Text = chiffre1h
                        a3.chiffre2.Text = chiffre2b
                    End If

                    a3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a3.chiffre1.Text = chiffre2b
                        a3.chiffre2.Text = chiffre1h
                    Else
                        a3.chiffre1.Text = chiffre1h
                        a3.chiffre2.Text = chiffre2b
                    End If
                    a3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        a3.chiffre1.Text = chiffre2b
                        a3.chiffre2.Text = chiffre1h
                    Else
                        a3.chiffre1.Text = chiffre1h
                        a3.chiffre2.Text = chiffre2b
                    End If
                    a3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        a3.chiffre3.Text = chiffre3d
                        a3.chiffre4.Text = chiffre1g
                        a3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            a3.chiffre3.Text = chiffre3d
                            a3.chiffre4.Text = chiffre1g
                        Else
                            a3.chiffre3.Text = chiffre1g
                            a3.chiffre4.Text = chiffre3d
                        End If

                        a3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            a3.chiffre3.Text = chiffre3d
                            a3.chiffre4.Text = chiffre1g
                        Else
                            a3.chiffre3.Text = chiffre1g
                            a3.chiffre4.Text = chiffre3d
                        End If
                        a3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            a3.chiffre3.Text = chiffre3d
                            a3.chiffre4.Text = chiffre1g
                        Else
                            a3.chiffre3.Text = chiffre1g
                            a3.chiffre4.Text = chiffre3d
                        End If
                        a3.signe2.Text = ":"
                    End If
                End If


                ' Row three here reads chiffre4g from the right-hand neighbour, not chiffre4b as
                ' in the other two windows.
                If trh3 = 1 Then
                    If operation = 1 Then
                        a3.chiffre5.Text = chiffre4g
                        a3.chiffre6.Text = chiffre1d
                        a3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            a3.chiffre5.Text = chiffre4g
                            a3.chiffre6.Text = chiffre1d
                        Else
                            a3.chiffre5.Text = chiffre1d
                            a3.chiffre6.Text = chiffre4g
                        End If

                        a3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            a3.chiffre5.Text = chiffre4g
                            a3.chiffre6.Text = chiffre1d
                        Else
                            a3.chiffre5.Text = chiffre1d
                            a3.chiffre6.Text = chiffre4g
                        End If
                        a3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            a3.chiffre5.Text = chiffre4g
                            a3.chiffre6.Text = chiffre1d
                        Else
                            a3.chiffre5.Text = chiffre1d
                            a3.chiffre6.Text = chiffre4g
                        End If
                        a3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then

                    a3.chiffre3.Text = "/"
                    a3.chiffre4.Text = "/"
                    a3.resultat2.Text = "/"
                    a3.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then

                    a3.chiffre5.Text = "/"
                    a3.chiffre6.Text = "/"
                    a3.resultat3.Text = "/"
                    a3.resultat3.Enabled = 0

                End If
                If trd3 = 0 And trh3 = 0 Then
                    a3.total.Text = "/"
                    a3.total.Enabled = 0
                End If
                ' Multiplier labels for row two and row three again depend on trd3 and trh3, so
                ' the right-hand contact controls the row-three labels here.
                If chiffremultiple = 1 Then
                    a3.m1.Text = nombrechiffre & " x"
                    a3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        a3.m3.Text = nombrechiffre & " x"
                        a3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        a3.m5.Text = nombrechiffre & " x"
                        a3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If


        End If


        ' No anchor matched: the drop was out of range, too low, or near no placed tile of an odd
        ' suffix, so the tile returns to triangle11_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_2.Top = triangle11_1.Top
            triangle11_2.Left = triangle11_1.Left

        End If
        ' Every rejection leaves earlier through Exit Sub, so a set flag here means an accepted
        ' drop; the counter therefore counts accepted drops, and compteur displays it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
