' Handles the release of the draggable tile triangle3_6 on Panel1. It tries to dock the tile
' against a tile that is already placed, checks the colour on each shared edge, and, on success,
' opens a calculseul window filled with one number pair per matching edge. There are three
' placement attempts: anchor on the left, anchor on the right, and anchor above. Each later
' attempt runs only if the earlier ones found no anchor. Placed tiles are recognised by Enabled =
' False, so disabling triangle3_6 is what makes it count as placed. The tr flags are reset on
' every release, while the chiffre values keep what an earlier drop wrote until they are
' overwritten.
Imports System.Drawing.Text

Partial Public Class jeua3
    Inherits Form


    ''' <summary>
    ''' Runs on every mouse release over triangle3_6, so what it does depends on where the preceding
    ''' drag left the tile's Top and Left.
    ''' </summary>
    Private Sub triangle3_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_6.MouseUpEvent

        ''''''''''simulation coup droit

        If e.button = 2 Then

            ' Button 2 is the right button. It swaps this tile for triangle3_1, and the placement
            ' checks below do not run.
            triangle3_6.Visible = False

            ' BringToFront draws triangle3_1 above any overlapping pictures in Panel1. Exit Sub
            ' below means no counter or calculation window is touched on a right release.
            triangle3_1.Visible = True

            triangle3_1.BringToFront()
            Exit Sub

        End If


        If e.button = 1 Then


            ' _mouseDown is cleared only for the left button; releases with any other button value
            ' fall through to the placement tests and leave the flag unchanged.
            _mouseDown = False

        End If

        ' trg1, trg2 and trg3 record which placement attempt found an anchor, and trd and trh of
        ' the same index record whether a second and third neighbour also matched. All of them
        ' must start at zero because every later branch, and every "/" blanking of a row, is
        ' decided from them alone.
        trg1 = 0

        trd1 = 0

        trh1 = 0

        trg2 = 0

        trd2 = 0

        trh2 = 0

        trg3 = 0

        trd3 = 0

        trh3 = 0

        ' These are the tile's own numbers on its three edges. Each is paired with a neighbour's
        ' number in the calculation window; for example, chiffre1g is set against chiffre2d when
        ' the tile docks to the right of an anchor.
        chiffre1g = 7

        chiffre1d = 1

        chiffre1h = 6

        '''''''''''test placement ancienne triangle 1

        For a = 1 To 61

            ' Candidate anchors are the odd-suffixed tiles triangle1_1 to triangle61_5 (suffix 1,
            ' 3 or 5). Even-suffixed tiles are checked only by the overlap guard further down.
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                ' Every one of the 183 built names triggers a full pass over Panel1.Controls. A
                ' name with no matching control is simply skipped.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only placed tiles (Enabled = False) can serve as anchors, and only while
                        ' triangle3_6 is released higher than socle1.Top minus one tile height. A
                        ' release lower than that finds no anchor in this scan.
                        If ctrl.Enabled = False And triangle3_6.Top < socle1.Top - (triangle1_1.Height) Then


                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the suffix, so "triangle12_3" gives "coul12_3d". couleur_triangle
                            ' receives that name through couleur1, and the test below reads
                            ' couleur after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()


                            ' A hit needs the tile within 10 pixels on both axes of the slot 30
                            ' pixels right of the anchor. Example: anchor at Left 100, Top 200 and
                            ' tile at Left 135, Top 195 give differences 5 and -5, so the tile
                            ' lands at Left 130, Top 200.
                            If triangle3_6.Top - ctrl.Top <= 10 And triangle3_6.Top - ctrl.Top >= -10 And triangle3_6.Left - (ctrl.Left + 30) <= 10 And triangle3_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' The anchor's d edge accepts colour 3 or 4. The value 4 is
                                ' accepted by every edge test in this handler, while the other
                                ' tests accept 1 or 2 alongside it.
                                If couleur = 3 Or couleur = 4 Then


                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage works from the name placed in chiffre, and its
                                    ' result is read from chiffred right after. The three lines
                                    ' must stay in this order.
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' The tile is moved onto the exact slot because the neighbour
                                    ' and overlap tests that follow compare positions with strict
                                    ' equality, not within 10 pixels.
                                    triangle3_6.Top = ctrl.Top

                                    triangle3_6.Left = ctrl.Left + 30

                                    ' Disabling the tile makes it match the Enabled = False test
                                    ' these scans use for placed tiles.
                                    triangle3_6.Enabled = False

                                    ' The scan keeps running after a hit, so another anchor in
                                    ' range later in the name order can move the tile again and
                                    ' overwrite chiffre2d.
                                    trg1 = 1

                                Else

                                    ' A wrong colour sends the tile back to triangle3_1's
                                    ' position. Exit Sub then skips the calculation window and the
                                    ' counter.
                                    triangle3_6.Top = triangle3_1.Top

                                    triangle3_6.Left = triangle3_1.Left

                                    Exit Sub


                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        '''''''''''test placement nouvelle triangle 1


        If trg1 = 1 Then


            ' Second neighbour: a placed odd-suffixed tile exactly 30 pixels right of the docked
            ' tile at the same Top. Its g edge meets the tile's d edge.
            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Exact equality works here only because the tile was just moved
                                ' onto a position derived from the anchor's Left and Top.
                                If triangle3_6.Left + 30 = ctrl2.Left And triangle3_6.Top = ctrl2.Top Then

                                    ' Colour 1 or 4 is accepted. A mismatch on this edge rejects
                                    ' the whole drop even though the first edge matched.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        triangle3_6.Top = triangle3_1.Top

                                        triangle3_6.Left = triangle3_1.Left

                                        ' Enabled is restored because the first test disabled the
                                        ' tile when it docked. Otherwise the scans would keep
                                        ' treating it as placed while it sits back at
                                        ' triangle3_1's position.
                                        triangle3_6.Enabled = True

                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next


                Next

            Next

        End If


        '''''''''''test placement triangle du bas


        If trg1 = 1 Then


            ' Third neighbour: a placed odd-suffixed tile whose Top is exactly 53 pixels above the
            ' tile at the same Left. Its b edge is matched against chiffre1h.
            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                If triangle3_6.Top - 53 = ctrl3.Top And triangle3_6.Left = ctrl3.Left Then

                                    ' Colour 2 or 4 is accepted. The result is kept in chiffre4b
                                    ' for row 3 of the window.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()

                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else

                                        triangle3_6.Top = triangle3_1.Top

                                        triangle3_6.Left = triangle3_1.Left

                                        triangle3_6.Enabled = True

                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ''''''''''''''''''''''calcule chiffre triangle 1

        For h = 1 To 61

            ' Overlap guard: a placed even-suffixed tile (suffix 2, 4 or 6) at exactly the tile's
            ' Top and Left blocks the drop. triangle3_6 is itself one of the scanned names, hence
            ' the name test. This guard runs even when trg1 = 0, with the tile where the user
            ' released it.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle3_6.Top = ctrl4.Top And triangle3_6.Left = ctrl4.Left And ctrl4.Name <> "triangle3_6" Then


                                ' The tile is re-enabled, moved back to triangle3_1's position and
                                ' the handler stops, so no window opens and the counter is
                                ' unchanged.
                                triangle3_6.Enabled = True

                                triangle3_6.Top = triangle3_1.Top

                                triangle3_6.Left = triangle3_1.Left

                                triangle3_6.Enabled = True

                                Exit Sub

                            End If


                        End If

                    End If

                Next

            Next

        Next

        ' A calculseul window is created only when the first edge matched. Row 1 always gets a
        ' pair; rows 2 and 3 are filled or blanked by trd1 and trh1.
        If trg1 = 1 Then

            Dim calcul1 As New calculseul

            calcul1.Show()


            ' operation picks the sign and ordering rule for every row. A value other than 1 to 4
            ' leaves the row's numbers and sign as the new window had them.
            If operation = 1 Then


                ' Addition keeps a fixed order: the anchor's number first, then the tile's own
                ' number.
                calcul1.chiffre1.Text = chiffre2d

                calcul1.chiffre2.Text = chiffre1g

                calcul1.signe1.Text = "+"



            ElseIf operation = 2 Then

                ' Subtraction puts first whichever value is greater by the > comparison. With
                ' chiffre2d = 4 and chiffre1g = 7 the row reads 7 - 4. Equal values go to the Else
                ' branch, which gives the same text.
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d

                    calcul1.chiffre2.Text = chiffre1g

                Else

                    calcul1.chiffre1.Text = chiffre1g

                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. For example, 0.7 gives Int(2.4) = 2, which swaps the order. Randomize with
                ' no argument reseeds from the system timer on each call.
                Randomize()

                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then


                    calcul1.chiffre1.Text = chiffre2d

                    calcul1.chiffre2.Text = chiffre1g

                Else

                    calcul1.chiffre1.Text = chiffre1g

                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "x"


            ElseIf operation = 4 Then

                ' Division uses the same larger-first rule as subtraction; only the sign text
                ' differs.
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d

                    calcul1.chiffre2.Text = chiffre1g

                Else

                    calcul1.chiffre1.Text = chiffre1g

                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = ":"


            End If

            ' Row 2 pairs the right-hand neighbour's chiffre3g with the tile's chiffre1d, using
            ' the same four operation rules as row 1.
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

                    mul = Int((2 * Rnd()) + 1)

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


            ' Row 3 pairs chiffre4b, from the tile 53 pixels above, with the tile's chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then


                    calcul1.chiffre5.Text = chiffre4b

                    calcul1.chiffre6.Text = chiffre1h

                    calcul1.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        calcul1.chiffre5.Text = chiffre4b

                        calcul1.chiffre6.Text = chiffre1h

                    Else

                        calcul1.chiffre5.Text = chiffre1h

                        calcul1.chiffre6.Text = chiffre4b

                    End If

                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then


                        calcul1.chiffre5.Text = chiffre4b

                        calcul1.chiffre6.Text = chiffre1h

                    Else

                        calcul1.chiffre5.Text = chiffre1h

                        calcul1.chiffre6.Text = chiffre4b

                    End If

                    calcul1.signe3.Text = "x"


                ElseIf operation = 4 Then


                    If chiffre4b > chiffre1h Then

                        calcul1.chiffre5.Text = chiffre4b

                        calcul1.chiffre6.Text = chiffre1h

                    Else

                        calcul1.chiffre5.Text = chiffre1h

                        calcul1.chiffre6.Text = chiffre4b

                    End If

                    calcul1.signe3.Text = ":"


                End If

            End If

            ' Rows whose edge did not match show "/" in both numbers and the result, and the
            ' result box is disabled so no answer can be typed there.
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


            ' total is blanked only when both extra rows are missing; with one extra row it stays
            ' enabled.
            If trd1 = 0 And trh1 = 0 Then

                calcul1.total.Text = "/"

                calcul1.total.Enabled = False


            End If

            ' When chiffremultiple is 1, the m labels of each shown row read nombrechiffre
            ' followed by " x". For example, nombrechiffre = 3 gives "3 x". Labels of blanked rows
            ' are left untouched.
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


        '''''''''''''test placement triangles côté gauche'''''''''''




        If trg1 = 0 Then


            ' Second attempt, reached only when no anchor was found on the left: the anchor now
            ' lies to the right of the tile.
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle3_6.Top < socle1.Top - (triangle1_1.Height) Then


                                ' The edges are swapped: the anchor's g edge faces the tile's d
                                ' edge, so couleur1 ends in "g" and colour 1 or 4 is accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"


                                couleur_triangle()


                                ' The target slot is 30 pixels left of the anchor. With the anchor
                                ' at Left 100, a release between Left 60 and 80 (and within 10
                                ' pixels of its Top) puts the tile at Left 70.
                                If triangle3_6.Top - ctrl.Top <= 10 And triangle3_6.Top - ctrl.Top >= -10 And triangle3_6.Left - (ctrl.Left - 30) <= 10 And triangle3_6.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle3_6.Top = ctrl.Top

                                        triangle3_6.Left = ctrl.Left - 30

                                        triangle3_6.Enabled = False

                                        trg2 = 1

                                        ' gauche is set only in this branch and is not reset
                                        ' anywhere in this handler, so a value left by an earlier
                                        ' drop persists.
                                        gauche = 1

                                    Else

                                        triangle3_6.Top = triangle3_1.Top

                                        triangle3_6.Left = triangle3_1.Left

                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Second neighbour for this attempt: a placed tile exactly 30 pixels to the left whose
            ' d edge meets the tile's g edge. Colour 3 or 4 is accepted and its number goes to
            ' chiffre3d.
            If trg2 = 1 Then


                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle3_6.Left - 30 = ctrl2.Left And triangle3_6.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle3_6.Top = triangle3_1.Top

                                            triangle3_6.Left = triangle3_1.Left

                                            triangle3_6.Enabled = True

                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If

                        Next


                    Next

                Next

            End If

            ' Third neighbour, 53 pixels above at the same Left, tested exactly as in the first
            ' attempt and again stored in chiffre4b.
            If trg2 = 1 Then


                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle3_6.Top - 53 = ctrl3.Top And triangle3_6.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else

                                            triangle3_6.Top = triangle3_1.Top

                                            triangle3_6.Left = triangle3_1.Left

                                            triangle3_6.Enabled = True

                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Same overlap guard as before. It also runs when trg2 = 0, testing the tile at its
            ' released position.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle3_6.Top = ctrl4.Top And triangle3_6.Left = ctrl4.Left And ctrl4.Name <> "triangle3_6" Then


                                    triangle3_6.Enabled = True

                                    triangle3_6.Top = triangle3_1.Top

                                    triangle3_6.Left = triangle3_1.Left

                                    triangle3_6.Enabled = True

                                    Exit Sub

                                End If


                            End If

                        End If

                    Next

                Next

            Next

            ' Rows for this attempt: chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim calcul2 As New calculseul

                calcul2.Show()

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

                ' Row 2 is filled only if the left neighbour matched. Otherwise the "/" block
                ' further down blanks it.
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


                        calcul2.chiffre5.Text = chiffre4b

                        calcul2.chiffre6.Text = chiffre1h

                        calcul2.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            calcul2.chiffre5.Text = chiffre4b

                            calcul2.chiffre6.Text = chiffre1h

                        Else

                            calcul2.chiffre5.Text = chiffre1h

                            calcul2.chiffre6.Text = chiffre4b

                        End If

                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then


                            calcul2.chiffre5.Text = chiffre4b

                            calcul2.chiffre6.Text = chiffre1h

                        Else

                            calcul2.chiffre5.Text = chiffre1h

                            calcul2.chiffre6.Text = chiffre4b

                        End If

                        calcul2.signe3.Text = "x"


                    ElseIf operation = 4 Then


                        If chiffre4b > chiffre1h Then

                            calcul2.chiffre5.Text = chiffre4b

                            calcul2.chiffre6.Text = chiffre1h

                        Else

                            calcul2.chiffre5.Text = chiffre1h

                            calcul2.chiffre6.Text = chiffre4b

                        End If

                        calcul2.signe3.Text = ":"


                    End If

                End If

                ' Blanking follows the same rule as for the first window, with trd2 and trh2.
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


                ' Row labels follow the same chiffremultiple rule as for the first window.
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

        '''''''''''''test positionnement triangle du bas''''''''''

        If trg1 = 0 And trg2 = 0 Then

            ' Third attempt, only when neither side docking matched: the tile is placed below an
            ' anchor.
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle3_6.Top < socle1.Top - (triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"


                                couleur_triangle()

                                ' The hit test is around the slot 53 pixels below the anchor at
                                ' the same Left. With the anchor at Top 200 and the tile at Top
                                ' 250, 250 - 200 - 53 = -3 is in range, so the tile goes to Top
                                ' 253.
                                If triangle3_6.Top - ctrl.Top - 53 <= 10 And triangle3_6.Top - ctrl.Top - 53 >= -10 And triangle3_6.Left - ctrl.Left <= 10 And triangle3_6.Left - ctrl.Left >= -10 Then

                                    ' The anchor's b edge accepts colour 2 or 4. Its number, kept
                                    ' in chiffre2b, is later paired with chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()

                                        chiffre2b = chiffreb

                                        triangle3_6.Top = ctrl.Top + 53

                                        triangle3_6.Left = ctrl.Left

                                        triangle3_6.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle3_6.Top = triangle3_1.Top

                                        triangle3_6.Left = triangle3_1.Left

                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Neighbour exactly 30 pixels to the left on its d edge, accepted on 3 or 4, stored in
            ' chiffre3d, flag trd3.
            If trg3 = 1 Then


                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle3_6.Left - 30 = ctrl2.Left And triangle3_6.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle3_6.Top = triangle3_1.Top

                                            triangle3_6.Left = triangle3_1.Left

                                            triangle3_6.Enabled = True

                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If

                        Next


                    Next

                Next

            End If

            ' Neighbour exactly 30 pixels to the right on its g edge, accepted on 1 or 4, stored
            ' in chiffre4g, flag trh3.
            If trg3 = 1 Then


                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle3_6.Left + 30 = ctrl3.Left And triangle3_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else

                                            triangle3_6.Top = triangle3_1.Top

                                            triangle3_6.Left = triangle3_1.Left

                                            triangle3_6.Enabled = True

                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Overlap guard for the third attempt. It runs even if trg3 stayed 0.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle3_6.Top = ctrl4.Top And triangle3_6.Left = ctrl4.Left And ctrl4.Name <> "triangle3_6" Then


                                    triangle3_6.Enabled = True

                                    triangle3_6.Top = triangle3_1.Top

                                    triangle3_6.Left = triangle3_1.Left

                                    triangle3_6.Enabled = True

                                    Exit Sub

                                End If


                            End If

                        End If

                    Next

                Next

            Next

            ' Rows: chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then


                Dim calcul3 As New calculseul

                calcul3.Show()

                If operation = 1 Then


                    calcul3.chiffre1.Text = chiffre2b

                    calcul3.chiffre2.Text = chiffre1h

                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then

                        calcul3.chiffre1.Text = chiffre2b

                        calcul3.chiffre2.Text = chiffre1h

                    Else

                        calcul3.chiffre1.Text = chiffre1h

                        calcul3.chiffre2.Text = chiffre2b

                    End If

                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then


                        calcul3.chiffre1.Text = chiffre2b

                        calcul3.chiffre2.Text = chiffre1h

                    Else

                        calcul3.chiffre1.Text = chiffre1h

                        calcul3.chiffre2.Text = chiffre2b

                    End If

                    calcul3.signe1.Text = "x"


                ElseIf operation = 4 Then


                    If chiffre2b > chiffre1h Then

                        calcul3.chiffre1.Text = chiffre2b

                        calcul3.chiffre2.Text = chiffre1h

                    Else

                        calcul3.chiffre1.Text = chiffre1h

                        calcul3.chiffre2.Text = chiffre2b

                    End If

                    calcul3.signe1.Text = ":"


                End If

                ' Row 2 uses the left neighbour's chiffre3d against the tile's chiffre1g.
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


                ' Row 3 uses the right neighbour's chiffre4g against the tile's chiffre1d.
                If trh3 = 1 Then

                    If operation = 1 Then


                        calcul3.chiffre5.Text = chiffre4g

                        calcul3.chiffre6.Text = chiffre1d

                        calcul3.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            calcul3.chiffre5.Text = chiffre4g

                            calcul3.chiffre6.Text = chiffre1d

                        Else

                            calcul3.chiffre5.Text = chiffre1d

                            calcul3.chiffre6.Text = chiffre4g

                        End If

                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then


                            calcul3.chiffre5.Text = chiffre4g

                            calcul3.chiffre6.Text = chiffre1d

                        Else

                            calcul3.chiffre5.Text = chiffre1d

                            calcul3.chiffre6.Text = chiffre4g

                        End If

                        calcul3.signe3.Text = "x"


                    ElseIf operation = 4 Then


                        If chiffre4g > chiffre1d Then

                            calcul3.chiffre5.Text = chiffre4g

                            calcul3.chiffre6.Text = chiffre1d

                        Else

                            calcul3.chiffre5.Text = chiffre1d

                            calcul3.chiffre6.Text = chiffre4g

                        End If

                        calcul3.signe3.Text = ":"


                    End If

                End If

                ' Missing rows are blanked and their result boxes disabled, as in the other two
                ' windows.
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

                ' The chiffremultiple labels again cover row 1 plus each row that matched.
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


        ' No attempt found an anchor, so the tile returns to triangle3_1's position without a
        ' window or a counter change.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle3_6.Top = triangle3_1.Top

            triangle3_6.Left = triangle3_1.Left

        End If

        ' compteurtriangle counts accepted drops and is shown in compteur. Any drop that ended
        ' through an Exit Sub never gets here, so rejected placements are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle


        End If


    End Sub
End Class
