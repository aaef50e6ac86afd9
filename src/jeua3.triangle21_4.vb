' Decides whether a dropped triangle tile can snap next to tiles already placed on Panel1, and
' when it does, opens an arithmetic exercise built from the numbers on the sides that touch. The
' drop handler tries three anchorings in turn: the tile's left (g) side against a neighbour's d
' side, its right (d) side against a neighbour's g side, and its h side under a neighbour's b
' side. A later anchoring is tried only if the earlier ones found nothing. Every neighbour check
' sets couleur1, calls couleur_triangle and reads couleur; it then sets chiffre, calls chiffrage
' and reads chiffred, chiffreg or chiffreb, so those form fields must be written and read in that
' order. The trg, trd and trh flags then decide which rows of the calculseul window are filled and
' which are blanked.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the drop of triangle21_4. The snap test does not run for the right mouse button, so
    ''' a right-click does not try to place the tile. If nothing matches, the tile goes back to
    ''' triangle21_1's position. Every rejection leaves through Exit Sub before the exercise window
    ''' and the counter. So only an accepted placement opens calculseul and adds to
    ''' compteurtriangle.
    ''' </summary>
    Private Sub triangle21_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_4.MouseUpEvent
        ' Button code 2 hides this tile and brings triangle21_5 to the front in its place. The
        ' handler leaves before any flag is reset or any position is changed.
        If e.button = 2 Then
            triangle21_4.Visible = False
            triangle21_5.Visible = True
            triangle21_5.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for button code 1. Any other code except 2 reaches the snap
        ' tests with the flag unchanged.
        If e.button = 1 Then _mouseDown = False

        ' These flags are form fields, so they are reset on every drop. trg1 to trg3 record which
        ' of the three anchorings succeeded. trd and trh with the same digit record the extra
        ' neighbours found for that anchoring. Values left over from an earlier drop would
        ' otherwise fill exercise rows or raise the counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own side values: 7 on the g side, 5 on the d side and 2 on the h side. Each
        ' one is paired in the exercise with the number on the neighbour side it touches: g with a
        ' d, d with a g, h with a b.
        chiffre1g = 7
        chiffre1d = 5
        chiffre1h = 2

        ' First anchoring: this tile's left side against the d side of a placed tile on its left.
        ' The loops build every name triangleA_B for A from 1 to 61 and odd B (1, 3, 5), then look
        ' each name up among Panel1's controls. A disabled control counts as a placed tile.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A snap is considered only while the tile's top is above socle1.Top by
                        ' more than the height of triangle1_1. A tile dropped lower matches
                        ' nothing in any anchoring and is sent back by the check near the end.
                        If ctrl.Enabled = False And triangle21_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight characters of "triangle", so
                            ' triangle12_3 gives the key coul12_3d. couleur_triangle takes this
                            ' key from couleur1 and leaves the colour code of that side in
                            ' couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            Call couleur_triangle()
                            ' The tile must lie within 10 pixels, on both axes, of the spot 30
                            ' pixels right of the candidate and at the same top. Example: a
                            ' candidate at Left 100, Top 95 and a tile dropped at Left 135, Top
                            ' 100 give differences of 5 and 5. That matches, and the tile is moved
                            ' to Left 130, Top 95.
                            If triangle21_4.Top - ctrl.Top <= 10 And triangle21_4.Top - ctrl.Top >= -10 And triangle21_4.Left - (ctrl.Left + 30) <= 10 And triangle21_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d side accepts colour 3 or 4. Any other colour at a matching
                                ' spot sends the tile back to triangle21_1's position before any
                                ' flag is set, and ends the handler.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage reads the key held in chiffre and leaves the
                                    ' d-side number in chiffred. The value is copied into
                                    ' chiffre2d at once because later calls reuse the same fields.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle21_4.Top = ctrl.Top
                                    triangle21_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' test the scans apply to every other tile. The scan keeps
                                    ' running after a match, so a later candidate within range of
                                    ' the new position can still move the tile again or reject it.
                                    triangle21_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle21_4.Top = triangle21_1.Top
                                    triangle21_4.Left = triangle21_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the tile now aligned to its neighbour, the tile on its right must sit exactly 30
        ' pixels away at the same top. Exact equality is enough here because the snap has just
        ' copied the neighbour's coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' This key ends in g because it is the right-hand tile's left side
                                ' that touches this tile's d side.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                If triangle21_4.Left + 30 = ctrl2.Left And triangle21_4.Top = ctrl2.Top Then
                                    ' A g side accepts colour 2 or 4. A match stores that tile's
                                    ' number in chiffre3g and sets trd1, which later fills row 2
                                    ' of the exercise.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap has already disabled the tile, so this
                                        ' rejection must re-enable it as well as move it back. The
                                        ' counter is not touched.
                                        triangle21_4.Top = triangle21_1.Top
                                        triangle21_4.Left = triangle21_1.Left
                                        triangle21_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a placed tile exactly 53 pixels above, with the same left, touches this
        ' tile's h side. That tile's b side must be colour 1 or 4; its number goes to chiffre4b
        ' and trh1 is set.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                Call couleur_triangle()
                                If triangle21_4.Top - 53 = ctrl3.Top And triangle21_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle21_4.Top = triangle21_1.Top
                                        triangle21_4.Left = triangle21_1.Left
                                        triangle21_4.Enabled = True
                                        ' As with the other side checks, a wrong colour undoes the
                                        ' whole placement, even though the left neighbour had
                                        ' already been accepted.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: any disabled control with an even second index (2, 4, 6) at exactly the
        ' tile's position sends the tile back. This tile's own name, triangle21_4, is one of those
        ' even names, hence the name test. The guard runs even when trg1 is 0, and then compares
        ' against the unsnapped drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle21_4.Top = ctrl4.Top And triangle21_4.Left = ctrl4.Left And ctrl4.Name <> "triangle21_4" Then
                                triangle21_4.Enabled = True
                                triangle21_4.Top = triangle21_1.Top
                                triangle21_4.Left = triangle21_1.Left
                                triangle21_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The exercise window is created only after all of the first anchoring's checks have
        ' passed. Show does not block, so the fields below are filled in on a window that is
        ' already visible.
        If trg1 = 1 Then

            Dim calcul As New calculseul

            calcul.Show()
            ' Row 1 pairs the left neighbour's d number (chiffre2d) with this tile's g value 7.
            ' The value of operation picks the sign: 1 is addition in a fixed order, 2 is
            ' subtraction and 4 is division with the larger number first, and 3 is multiplication
            ' in a random order. Any other value leaves the row as calculseul created it.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: with chiffre2d = 3 the test against 7 fails, so the row shows 7 then 3.
                ' Equal values take the Else branch, which gives the same pair.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is 1 or 2 with equal odds. A
                ' 1 keeps the neighbour's number first; a 2 puts this tile's number first.
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd) + 1)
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

            ' Row 2 is filled only when a right neighbour was found. It pairs that neighbour's g
            ' number (chiffre3g) with this tile's d value 5, using the same per-operation ordering
            ' as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: with chiffre3g = 8, 8 > 5, so the row shows 8 then 5.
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
                    mul = Int((2 * Rnd) + 1)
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

            ' Row 3 is filled only when a tile above was found. It pairs that tile's b number
            ' (chiffre4b) with this tile's h value 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' A missing right neighbour blanks row 2 with "/" and disables its result box, so only
            ' sides that actually touch become exercises.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            ' A missing tile above blanks row 3 in the same way.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' With neither extra neighbour there is only one calculation, so the total box is
            ' blanked and disabled as well. If either neighbour exists, the total stays open.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of row 1 get nombrechiffre followed by " x".
            ' The labels of rows 2 and 3 get the prefix only if their neighbour was found, so
            ' blanked rows are left alone.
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

        ' Second anchoring, tried only when the first found nothing: this tile's right side
        ' against the g side of a placed tile on its right.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit as in the first anchoring applies, so a low
                            ' drop cannot snap by this route either.
                            If ctrl.Enabled = False And triangle21_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' The target spot is 30 pixels left of the candidate. Example: a
                                ' candidate at Left 200, Top 95 and a tile at Left 165, Top 90
                                ' give differences of -5 and -5. That matches, and the tile snaps
                                ' to Left 170, Top 95.
                                If triangle21_4.Top - ctrl.Top <= 10 And triangle21_4.Top - ctrl.Top >= -10 And triangle21_4.Left - (ctrl.Left - 30) <= 10 And triangle21_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g side accepts colour 2 or 4, and its number goes to
                                    ' chiffre2g. gauche is set to 1 only by this anchoring.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_4.Top = ctrl.Top
                                        triangle21_4.Left = ctrl.Left - 30
                                        triangle21_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' This rejection happens before the tile is disabled, so
                                        ' it only moves the tile back.
                                        triangle21_4.Top = triangle21_1.Top
                                        triangle21_4.Left = triangle21_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the tile snapped, its neighbour on the other side must sit exactly 30 pixels to
            ' the left. That tile's d side must be colour 3 or 4; its number goes to chiffre3d and
            ' trd2 is set.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle21_4.Left - 30 = ctrl2.Left And triangle21_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The tile was disabled by the snap, so it is
                                            ' re-enabled as it goes back.
                                            triangle21_4.Top = triangle21_1.Top
                                            triangle21_4.Left = triangle21_1.Left
                                            triangle21_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check above is the same as in the first anchoring: exact offset 53, b side
            ' colour 1 or 4, number in chiffre4b. The difference is that it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    Call couleur_triangle()
                                    If triangle21_4.Top - 53 = ctrl3.Top And triangle21_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle21_4.Top = triangle21_1.Top
                                            triangle21_4.Left = triangle21_1.Left
                                            triangle21_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard, now tested against the position set by the second anchoring,
            ' or against the drop spot if nothing snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_4.Top = ctrl4.Top And triangle21_4.Left = ctrl4.Left And ctrl4.Name <> "triangle21_4" Then
                                    triangle21_4.Enabled = True
                                    triangle21_4.Top = triangle21_1.Top
                                    triangle21_4.Left = triangle21_1.Left
                                    triangle21_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this anchoring, row 1 pairs the right neighbour's g number (chiffre2g) with this
            ' tile's d value 5. Row 2 pairs the left neighbour's d number with g value 7. Row 3
            ' pairs the b number of the tile above with h value 2.
            If trg2 = 1 Then

                Dim calcul As New calculseul

                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: with chiffre2g = 9, 9 > 5, so the row shows 9 then 5.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' Row 2 depends on trd2, the flag of this anchoring; the first anchoring's flags
                ' are all still 0 here.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 reuses chiffre4b, written by this anchoring's check above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' The blanking is tied to trd2 and trh2, so a row is blanked exactly when its
                ' neighbour check in this anchoring found nothing.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The prefix logic is the same as in the first anchoring, keyed to this
                ' anchoring's flags.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Third anchoring, tried only when neither side snapped: this tile's h side under the b
        ' side of a placed tile above it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                Call couleur_triangle()
                                ' The tile must be within 10 pixels of the spot 53 pixels below
                                ' the candidate with the same left. Example: a candidate at Top
                                ' 100, Left 60 and a tile at Top 160, Left 55 give 160 - 100 - 53
                                ' = 7 and -5. That matches, and the tile snaps to Top 153, Left
                                ' 60.
                                If triangle21_4.Top - ctrl.Top - 53 <= 10 And triangle21_4.Top - ctrl.Top - 53 >= -10 And triangle21_4.Left - ctrl.Left <= 10 And triangle21_4.Left - ctrl.Left >= -10 Then
                                    ' A b side accepts colour 1 or 4, and its number goes to
                                    ' chiffre2b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle21_4.Top = ctrl.Top + 53
                                        triangle21_4.Left = ctrl.Left
                                        triangle21_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' The tile is not yet disabled at this point, so returning
                                        ' it needs only the move.
                                        triangle21_4.Top = triangle21_1.Top
                                        triangle21_4.Left = triangle21_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Next, the neighbour exactly 30 pixels to the left: its d side must be colour 3 or 4,
            ' its number goes to chiffre3d and trd3 is set. chiffre3d is shared with the second
            ' anchoring, but only one anchoring runs per drop.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle21_4.Left - 30 = ctrl2.Left And triangle21_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_4.Top = triangle21_1.Top
                                            triangle21_4.Left = triangle21_1.Left
                                            triangle21_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Then the neighbour exactly 30 pixels to the right: its g side must be colour 2 or 4,
            ' its number goes to chiffre4g and trh3 is set. There is no tile-above check here
            ' because the h side already holds the anchor.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle21_4.Left + 30 = ctrl3.Left And triangle21_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle21_4.Top = triangle21_1.Top
                                            triangle21_4.Left = triangle21_1.Left
                                            triangle21_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard, tested against the position set by the third anchoring.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_4.Top = ctrl4.Top And triangle21_4.Left = ctrl4.Left And ctrl4.Name <> "triangle21_4" Then
                                    triangle21_4.Enabled = True
                                    triangle21_4.Top = triangle21_1.Top
                                    triangle21_4.Left = triangle21_1.Left
                                    triangle21_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this anchoring, row 1 pairs the b number of the tile above (chiffre2b) with h
            ' value 2. Row 2 pairs the left neighbour's d number with g value 7. Row 3 pairs the
            ' right neighbour's g number with d value 5.
            If trg3 = 1 Then
                Dim calcul As New calculseul

                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: with chiffre2b = 2 the test 2 > 2 fails, and the Else branch gives
                    ' 2 then 2.
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' Row 2 here comes from the left neighbour.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 here comes from the right neighbour rather than from a tile above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' The rows of neighbours that were not found are blanked and their result boxes
                ' disabled, as in the other anchorings.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                ' The total is disabled only when the anchor pair is the sole calculation.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The prefix labels follow the same rule, keyed to trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' When no anchoring snapped, including a drop below the height limit, the tile returns to
        ' triangle21_1's position without Exit Sub. It stays enabled, and the counter below is
        ' skipped because all three flags are 0.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_4.Top = triangle21_1.Top
            triangle21_4.Left = triangle21_1.Left
        End If

        ' At most one of these flags can be 1, because each later anchoring runs only when the
        ' earlier flags are 0. An accepted drop therefore adds exactly one, and compteur shows the
        ' running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
