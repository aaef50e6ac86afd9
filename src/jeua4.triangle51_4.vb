Imports System.Math
Imports AxTransPicture
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns nothing and works only through side effects: it moves and enables or disables
    ''' triangle51_4, writes the shared chiffre*, tr*, mul and gauche fields, can open one
    ''' calculseul form, and can bump compteurtriangle. Every rejection path ends with Exit Sub,
    ''' which skips both the form and the counter.
    ''' </summary>
    Private Sub triangle51_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_4.MouseUpEvent
        ' The right button hides this tile and brings triangle51_5 to the front in its place. The
        ' placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle51_4.Visible = False
            triangle51_5.Visible = True
            triangle51_5.BringToFront()
            Exit Sub

        End If
        ' Only the left button clears _mouseDown, but any release other than the right button goes
        ' on to the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every release starts with all nine flags at zero. A g flag records which of the three
        ' snap orders succeeded, and the matching d and h flags record whether the second and
        ' third rows of that order's calculseul form get filled.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' At most one of these three forms is created per release, because the second and third
        ' snap orders are guarded by the earlier g flags being zero.
        Dim calc As calculseul, calc1 As calculseul, calc2 As calculseul

        ' Each of these numbers meets the number of the neighbour side it faces. chiffre1g is
        ' paired with a neighbour's d value, chiffre1d with a neighbour's g value, and chiffre1h
        ' with a neighbour's b value, in all three forms below.
        chiffre1g = 5 : chiffre1d = 1 : chiffre1h = 4 ' chiffres initiaux 
        ' Candidate names use only odd suffixes 1, 3 and 5, so triangle51_4 (even suffix) is never
        ' tested against itself here. For each name, the whole Panel1.Controls collection is
        ' walked to find the control carrying it.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Builds names such as "triangle12_3" from a = 12 and b = 3.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The height test only allows
                        ' the snap while this tile is above the base: with socle1.Top 500 and
                        ' triangle1_1.Height 50, Top must be below 450.
                        If ctrl.Enabled = False And triangle51_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and a
                            ' length of 12 just takes the rest. So "triangle12_3" gives "12_3",
                            ' and couleur1 becomes "coul12_3d".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 is set before this call and couleur is tested after it, so
                            ' the two steps must stay in this order.
                            couleur_triangle()
                            ' Snaps when the tile is within 10 either way of the spot 30 to the
                            ' right of the fixed tile. With that tile at Left 200, Top 100, a drop
                            ' at Left 236, Top 95 gives offsets 6 and -5, so the tile snaps to
                            ' Left 230, Top 100.
                            If triangle51_4.Top - ctrl.Top <= 10 And triangle51_4.Top - ctrl.Top >= -10 And triangle51_4.Left - (ctrl.Left + 30) <= 10 And triangle51_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d-suffixed key is accepted only for couleur 3 or 4, the same
                                ' rule used by the other d-key checks below.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre is set just before chiffrage(), and chiffred is read
                                    ' straight after it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap writes exact coordinates, which lets the neighbour
                                    ' checks that follow use plain equality instead of a
                                    ' tolerance.
                                    triangle51_4.Top = ctrl.Top
                                    triangle51_4.Left = ctrl.Left + 30
                                    ' Disabling the tile puts it in the same state the scans use
                                    ' to recognise placed tiles. The scan does not stop here: any
                                    ' later matching fixed tile is tested against this new
                                    ' position and can snap it again.
                                    triangle51_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On a refused colour the tile goes back to triangle51_1's
                                    ' position without a form or a counter change. Enabled is left
                                    ' as it is on this path.
                                    triangle51_4.Top = triangle51_1.Top
                                    triangle51_4.Left = triangle51_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second pass, for the right-hand neighbour. It runs only if the tile snapped, because it
        ' compares the snapped coordinates exactly.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g-suffixed key is used here, because this tile's
                                ' d side faces that neighbour's g side.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Matches only a fixed tile exactly 30 to the right on the same
                                ' Top. With this tile at Left 230, the neighbour must sit at Left
                                ' 260.
                                If triangle51_4.Left + 30 = ctrl2.Left And triangle51_4.Top = ctrl2.Top Then
                                    ' g-suffixed keys accept any couleur from 1 to 4, so only a
                                    ' value outside that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Undoes the snap, including re-enabling the tile that was
                                        ' disabled when it snapped, so it can be dragged again.
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left
                                        triangle51_4.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Third pass, for a fixed tile directly above the snapped tile. This one also runs only
        ' after a snap.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' The tile above must sit exactly 53 higher in the same column.
                                ' With this tile at Top 153, that means Top 100.
                                If triangle51_4.Top - 53 = ctrl3.Top And triangle51_4.Left = ctrl3.Left Then
                                    ' b-suffixed keys accept only couleur 1 or 4, the same rule
                                    ' used by the other b-key checks below.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' Undoes the snap in the same way as the right-neighbour
                                        ' rejection.
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left
                                        triangle51_4.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Occupancy check over the even-suffix tiles (2, 4, 6). It rejects the drop if a fixed
        ' even tile already holds exactly this position. It runs whether or not a snap happened.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from matching itself, since
                            ' triangle51_4 is one of the names generated here.
                            If triangle51_4.Top = ctrl4.Top And triangle51_4.Left = ctrl4.Left And ctrl4.Name <> "triangle51_4" Then
                                ' Re-enables and returns the tile. Exit Sub then skips the form
                                ' and the counter, even though neighbour flags may already be set.
                                triangle51_4.Enabled = True
                                triangle51_4.Top = triangle51_1.Top
                                triangle51_4.Left = triangle51_1.Left
                                triangle51_4.Enabled = True

                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next


        ' Fills the first form when the tile was snapped to the right of a fixed tile. Row 1 pairs
        ' chiffre2d with chiffre1g.
        If trg1 = 1 Then
            calc = New calculseul
            ' The form is shown before its fields are filled, so the texts are set on an open
            ' window.
            calc.Show()

            ' Only operation codes 1 to 4 set a sign. Any other value leaves row 1's numbers and
            ' sign untouched.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first, and a tie puts chiffre1g first.
                ' With chiffre2d = 3 and chiffre1g = 5, the row reads 5 - 3.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d

                End If
                calc.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or 2 with about
                ' equal odds. A draw of 0.73 gives 2.46, which becomes 2, so chiffre1g goes first.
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
                ' Division uses the same larger-first order as subtraction, with ties putting
                ' chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"

            End If

            ' Row 2 is filled only if a right-hand neighbour was accepted. It pairs chiffre3g with
            ' chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"

                ElseIf operation = 2 Then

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

            ' Row 3 is filled only if a tile above was accepted. It pairs chiffre4b with
            ' chiffre1h.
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

            ' With no right-hand neighbour, row 2 shows "/" and its result box is disabled, so
            ' that row cannot be answered.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False

            End If

            ' The same placeholder treatment is applied to row 3 when no tile above was found.
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False

            End If

            ' The total is disabled only when both extra rows are missing, leaving row 1 alone on
            ' the form.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each filled row's m labels show nombrechiffre followed by
            ' " x". Rows shown as "/" keep their m labels unchanged.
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


        ' Second snap order, tried only when the first found no spot: the tile is placed to the
        ' left of a fixed tile.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_4.Top < socle1.Top - triangle1_1.Height Then
                                ' This time the fixed tile's g-suffixed key is checked, because
                                ' this tile's d side faces it.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target spot is 30 to the left, with the same 10 tolerance.
                                ' With the fixed tile at Left 200, a drop at Left 163 gives 163 -
                                ' 170 = -7 and snaps to Left 170.
                                If triangle51_4.Top - ctrl.Top <= 10 And triangle51_4.Top - ctrl.Top >= -10 And triangle51_4.Left - (ctrl.Left - 30) <= 10 And triangle51_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_4.Top = ctrl.Top
                                        triangle51_4.Left = ctrl.Left - 30
                                        triangle51_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-hand snap.
                                        gauche = 1

                                    Else
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a further fixed tile exactly 30 to the left of the snapped tile, using its
            ' d-suffixed key, which faces this tile's g side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle51_4.Left - 30 = ctrl2.Left And triangle51_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left
                                            triangle51_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Looks for a fixed tile exactly 53 above, using the same b-key rule as in the first
            ' order.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle51_4.Top - 53 = ctrl3.Top And triangle51_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left
                                            triangle51_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Same even-suffix occupancy check as the first order, applied after the left-hand
            ' snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_4.Top = ctrl4.Top And triangle51_4.Left = ctrl4.Left And ctrl4.Name <> "triangle51_4" Then
                                    triangle51_4.Enabled = True
                                    triangle51_4.Top = triangle51_1.Top
                                    triangle51_4.Left = triangle51_1.Left
                                    triangle51_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4b with chiffre1h. Ordering, random swap and placeholders follow the
            ' same rules as the first form.
            If trg2 = 1 Then
                calc1 = New calculseul
                calc1.Show()

                If operation = 1 Then
                    calc1.chiffre1.Text = chiffre2g
                    calc1.chiffre2.Text = chiffre1d
                    calc1.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calc1.chiffre1.Text = chiffre2g
                        calc1.chiffre2.Text = chiffre1d
                    Else
                        calc1.chiffre1.Text = chiffre1d
                        calc1.chiffre2.Text = chiffre2g

                    End If
                    calc1.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1.chiffre1.Text = chiffre2g
                        calc1.chiffre2.Text = chiffre1d
                    Else
                        calc1.chiffre1.Text = chiffre1d
                        calc1.chiffre2.Text = chiffre2g
                    End If
                    calc1.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc1.chiffre1.Text = chiffre2g
                        calc1.chiffre2.Text = chiffre1d
                    Else
                        calc1.chiffre1.Text = chiffre1d
                        calc1.chiffre2.Text = chiffre2g
                    End If
                    calc1.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calc1.chiffre3.Text = chiffre3d
                        calc1.chiffre4.Text = chiffre1g
                        calc1.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d

                        End If
                        calc1.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d
                        End If
                        calc1.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d
                        End If
                        calc1.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                        calc1.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calc1.chiffre5.Text = chiffre4b
                            calc1.chiffre6.Text = chiffre1h
                        Else
                            calc1.chiffre5.Text = chiffre1h
                            calc1.chiffre6.Text = chiffre4b

                        End If
                        calc1.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc1.chiffre5.Text = chiffre4b
                            calc1.chiffre6.Text = chiffre1h
                        Else
                            calc1.chiffre5.Text = chiffre1h
                            calc1.chiffre6.Text = chiffre4b
                        End If
                        calc1.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc1.chiffre5.Text = chiffre4b
                            calc1.chiffre6.Text = chiffre1h
                        Else
                            calc1.chiffre5.Text = chiffre1h
                            calc1.chiffre6.Text = chiffre4b
                        End If
                        calc1.signe3.Text = ":"

                    End If

                End If

                If trd2 = 0 Then
                    calc1.chiffre3.Text = "/"
                    calc1.chiffre4.Text = "/"
                    calc1.resultat2.Text = "/"
                    calc1.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calc1.chiffre5.Text = "/"
                    calc1.chiffre6.Text = "/"
                    calc1.resultat3.Text = "/"
                    calc1.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    calc1.total.Text = "/"
                    calc1.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    calc1.m1.Text = nombrechiffre & " x"
                    calc1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc1.m3.Text = nombrechiffre & " x"
                        calc1.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calc1.m5.Text = nombrechiffre & " x"
                        calc1.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If
        End If

        ' Third snap order, tried only when neither sideways snap happened: the tile is placed
        ' under a fixed tile.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The target is 53 below the fixed tile within 10 either way. With
                                ' the fixed tile at Top 100 and Left 200, a drop at Top 158, Left
                                ' 204 gives offsets 5 and 4, so the tile snaps to Top 153, Left
                                ' 200.
                                If triangle51_4.Top - ctrl.Top - 53 <= 10 And triangle51_4.Top - ctrl.Top - 53 >= -10 And triangle51_4.Left - ctrl.Left <= 10 And triangle51_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The Top written here is what the exact neighbour tests
                                        ' below compare against.
                                        triangle51_4.Top = ctrl.Top + 53
                                        triangle51_4.Left = ctrl.Left
                                        triangle51_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a fixed tile exactly 30 to the left, on its d-suffixed key.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle51_4.Left - 30 = ctrl2.Left And triangle51_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left
                                            triangle51_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Here the third check looks to the right (30 further on, g-suffixed key), not above.
            ' So trh3 and row 3 of this form come from the right-hand neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle51_4.Left + 30 = ctrl3.Left And triangle51_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left
                                            triangle51_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Same even-suffix occupancy check, applied after the downward snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_4.Top = ctrl4.Top And triangle51_4.Left = ctrl4.Left And ctrl4.Name <> "triangle51_4" Then
                                    triangle51_4.Enabled = True
                                    triangle51_4.Top = triangle51_1.Top
                                    triangle51_4.Left = triangle51_1.Left
                                    triangle51_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calc2 = New calculseul
                calc2.Show()

                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2b
                    calc2.chiffre2.Text = chiffre1h
                    calc2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calc2.chiffre1.Text = chiffre2b
                        calc2.chiffre2.Text = chiffre1h
                    Else
                        calc2.chiffre1.Text = chiffre1h
                        calc2.chiffre2.Text = chiffre2b

                    End If
                    calc2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2b
                        calc2.chiffre2.Text = chiffre1h
                    Else
                        calc2.chiffre1.Text = chiffre1h
                        calc2.chiffre2.Text = chiffre2b
                    End If
                    calc2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc2.chiffre1.Text = chiffre2b
                        calc2.chiffre2.Text = chiffre1h
                    Else
                        calc2.chiffre1.Text = chiffre1h
                        calc2.chiffre2.Text = chiffre2b
                    End If
                    calc2.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d

                        End If
                        calc2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4g
                        calc2.chiffre6.Text = chiffre1d
                        calc2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calc2.chiffre5.Text = chiffre4g
                            calc2.chiffre6.Text = chiffre1d
                        Else
                            calc2.chiffre5.Text = chiffre1d
                            calc2.chiffre6.Text = chiffre4g

                        End If
                        calc2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4g
                            calc2.chiffre6.Text = chiffre1d
                        Else
                            calc2.chiffre5.Text = chiffre1d
                            calc2.chiffre6.Text = chiffre4g
                        End If
                        calc2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc2.chiffre5.Text = chiffre4g
                            calc2.chiffre6.Text = chiffre1d
                        Else
                            calc2.chiffre5.Text = chiffre1d
                            calc2.chiffre6.Text = chiffre4g
                        End If
                        calc2.signe3.Text = ":"

                    End If

                End If

                If trd3 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If
        End If

        ' No snap order found a spot, so the tile is sent back to triangle51_1's position, and it
        ' stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_4.Top = triangle51_1.Top
            triangle51_4.Left = triangle51_1.Left

        End If

        ' Exactly one successful snap per release raises the counter by one. Rejected drops left
        ' earlier through Exit Sub and never get here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
