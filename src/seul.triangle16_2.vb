' Handles the release of one draggable number tile, triangle16_2, on a board of tiles inside
' Panel1. The tile's three sides carry the numbers 5, 8 and 2. On release it tries three
' placements in a fixed order: just to the right of an already placed tile (the anchor), just to
' its left, or just below it. Each attempt snaps the tile when an anchor is within 10 pixels and
' the anchor's touching side has an accepted colour code, then checks the tile's other two sides
' against exact neighbours. Colour and number lookups go through couleur_triangle and chiffrage:
' the code sets couleur1 or chiffre first, then reads couleur, chiffred, chiffreg or chiffreb. A
' successful placement opens a calculseul window filled with up to three number pairs and an
' operator chosen by operation, and adds one to the tile counter; any mismatch sends the tile back
' to triangle16_1's position.
Imports System.Runtime.InteropServices
Imports System.Media

Partial Public Class seul
    Inherits Form


    ''' <summary>
    ''' Runs when a mouse button is released over the tile. A right release swaps to triangle16_3
    ''' and stops. Otherwise attempts 1 (right of an anchor), 2 (left of an anchor) and 3 (below an
    ''' anchor) run in order. Each later attempt starts only if every earlier one left its flag at
    ''' 0, so at most one calculseul window opens per release. A colour mismatch or overlap found
    ''' along the way sends the tile home and leaves the handler at once, without opening a window
    ''' or counting.
    ''' </summary>
    Private Sub triangle16_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_2.MouseUpEvent

        ' Button 2 is the right mouse button: this tile is hidden and triangle16_3 is shown on top
        ' in its place. The placement checks below do not run for this release.
        If e.button = 2 Then
            triangle16_2.Visible = False
            triangle16_3.Visible = True
            triangle16_3.BringToFront()
            Exit Sub
        End If


        ' Only a left release clears the form-level _mouseDown flag; a release of any other button
        ' except the right one leaves it unchanged but still runs all the placement checks below.
        If e.button = 1 Then

            _mouseDown = False

        End If


        ' These nine flags are form-level and keep their values from the previous release, so they
        ' are zeroed first. The suffixes 1, 2 and 3 stand for attempts 1, 2 and 3. trg marks that
        ' the anchor was found, and trd and trh mark that the second and third sides found an
        ' accepted neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' The numbers on this tile's three sides. Each one is paired with the number on the
        ' touching side of a neighbour when the calculseul window is filled; for example, in
        ' attempt 1, chiffre1g = 5 meets the anchor's chiffre2d.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 2


        ' One window variable per attempt; because only one attempt can succeed, at most one of
        ' the three is ever created.
        Dim cl2 As calculseul

        Dim cl1 As calculseul
        Dim cl3 As calculseul

        ' Attempt 1 looks for an anchor: a disabled tile named triangleA_B, with A from 1 to 61
        ' and B = 1, 3 or 5, lying just to the left of where this tile was dropped. Names that no
        ' control carries are simply never matched.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' Each of the 183 generated names is compared against every control in Panel1, so
                ' one search is 183 passes over the panel; every later search in this handler
                ' repeats that cost.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled tile counts as already placed. The drop must also sit higher
                        ' than socle1's top minus one tile height (triangle1_1.Height); a drop at
                        ' or below that line finds no anchor in any attempt.
                        If ctrl.Enabled = False And triangle16_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8-letter prefix "triangle", so for
                            ' triangle16_1 this builds "coul16_1d". The code sets couleur1 before
                            ' calling couleur_triangle and then tests couleur as the colour of
                            ' that side.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' A ±10 pixel window on both axes around the snap point, which is the
                            ' anchor's top and the anchor's left plus 30. Example: an anchor at
                            ' Left 200, Top 100 and a drop at Left 236, Top 95 give 236 − 230 = 6
                            ' and 95 − 100 = −5, both within range, so the tile snaps to Left 230,
                            ' Top 100.
                            If triangle16_2.Top - ctrl.Top <= 10 And triangle16_2.Top - ctrl.Top >= -10 And triangle16_2.Left - (ctrl.Left + 30) <= 10 And triangle16_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' A d side accepts codes 1 and 4. Elsewhere a g side accepts 3 or
                                ' 4 and a b side accepts 2 or 4, so code 4 is accepted on every
                                ' side.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage follows the same pattern, with chiffre set as its
                                    ' input; the anchor's d-side number is read back from chiffred
                                    ' and kept in chiffre2d for row 1.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap uses exact grid coordinates because the later
                                    ' neighbour searches compare positions with strict equality,
                                    ' not the ±10 window. Disabling the tile makes it pass the
                                    ' same Enabled = False test this handler uses to recognise
                                    ' placed tiles.
                                    triangle16_2.Top = ctrl.Top
                                    triangle16_2.Left = ctrl.Left + 30
                                    triangle16_2.Enabled = False
                                    trg1 = 1


                                Else
                                    ' An anchor within reach but with an unaccepted colour ends
                                    ' the whole release: the tile returns to triangle16_1's spot,
                                    ' and the left and below attempts are never tried.
                                    triangle16_2.Top = triangle16_1.Top
                                    triangle16_2.Left = triangle16_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second side for attempt 1: a placed tile exactly 30 pixels to the right at the same top
        ' must show code 3 or 4 on its g side, and its number becomes chiffre3g. If no tile is
        ' there, trd1 stays at 0, and row 2 of the window is blanked later.
        If trg1 = 1 Then



            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            ' Unlike the anchor search, the neighbour searches apply no height
                            ' limit against socle1 and no tolerance; only exact coordinates match.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()


                                If triangle16_2.Left + 30 = ctrl2.Left And triangle16_2.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A mismatching neighbour undoes the snap. The tile goes
                                        ' home and is re-enabled, so it is no longer treated as
                                        ' placed, and the handler stops before any window or
                                        ' counter update.
                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left
                                        triangle16_2.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If
                    Next

                Next
            Next

        End If

        ' Third side for attempt 1: a placed tile exactly 53 pixels higher at the same left, whose
        ' b side must be code 2 or 4. Its number becomes chiffre4b and is paired with this tile's
        ' chiffre1h in row 3.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()


                                If triangle16_2.Top - 53 = ctrl3.Top And triangle16_2.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' Same undo as for a mismatching right neighbour: home
                                        ' position, enabled again, nothing counted.
                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left
                                        triangle16_2.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If
                    Next

                Next
            Next


        End If

        ' Overlap check over the even-numbered tiles (suffix 2, 4 or 6). If a placed one sits at
        ' exactly this tile's coordinates, the tile goes home and the handler stops. triangle16_2
        ' is one of the generated names, so it is excluded by name; without that, a snap that has
        ' just disabled the tile would always collide with itself. This check runs even when
        ' attempt 1 found no anchor.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then


                            If triangle16_2.Top = ctrl4.Top And triangle16_2.Left = ctrl4.Left And (ctrl4.Name <> "triangle16_2") Then


                                triangle16_2.Enabled = True

                                triangle16_2.Top = triangle16_1.Top
                                triangle16_2.Left = triangle16_1.Left
                                triangle16_2.Enabled = True

                                Exit Sub

                            End If

                        End If
                    End If
                Next

            Next
        Next

        ' Attempt 1 succeeded. A new calculseul window is shown, Timer2 is started and valide is
        ' set to "1", which is also done by the other two attempts on success. Row 1 is always
        ' filled; rows 2 and 3 are filled only when their flags are set.
        If trg1 = 1 Then
            'nombre à gauche dessus et résultat 3

            cl1 = New calculseul
            cl1.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign and order. With 1, the pair keeps a fixed order with +.
            ' With 2 and 4, the value that compares greater with > goes first. With 3, the order
            ' is chosen at random and the sign is x. Example: with chiffre2d = 3 and operation 2,
            ' 3 > 5 is false, so the row reads 5 - 3.
            If operation = 1 Then

                cl1.chiffre1.Text = chiffre2d
                cl1.chiffre2.Text = chiffre1g
                cl1.signe1.Text = "+"
            Else
                If operation = 2 Then

                    ' When both values compare equal, this tile's number is written first, which
                    ' gives the same row either way.
                    If chiffre2d > chiffre1g Then
                        cl1.chiffre1.Text = chiffre2d
                        cl1.chiffre2.Text = chiffre1g

                    Else
                        cl1.chiffre1.Text = chiffre1g
                        cl1.chiffre2.Text = chiffre2d
                    End If
                    cl1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) is 1 or 2
                        ' because Rnd returns a value in [0, 1): 1 keeps the anchor's number
                        ' first, and 2 swaps the pair.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            cl1.chiffre1.Text = chiffre2d
                            cl1.chiffre2.Text = chiffre1g

                        Else

                            cl1.chiffre1.Text = chiffre1g
                            cl1.chiffre2.Text = chiffre2d

                        End If
                        cl1.signe1.Text = "x"
                    Else
                        ' An operation value outside 1 to 4 leaves row 1's numbers and sign as the
                        ' new window created them.
                        If operation = 4 Then

                            If chiffre2d > chiffre1g Then
                                cl1.chiffre1.Text = chiffre2d
                                cl1.chiffre2.Text = chiffre1g

                            Else
                                cl1.chiffre1.Text = chiffre1g
                                cl1.chiffre2.Text = chiffre2d
                            End If
                            cl1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If


            ' Row 2 pairs the right neighbour's chiffre3g with this tile's chiffre1d under the
            ' same operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then

                    cl1.chiffre3.Text = chiffre3g
                    cl1.chiffre4.Text = chiffre1d
                    cl1.signe2.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            cl1.chiffre3.Text = chiffre3g
                            cl1.chiffre4.Text = chiffre1d
                        Else
                            cl1.chiffre3.Text = chiffre1d
                            cl1.chiffre4.Text = chiffre3g
                        End If


                        cl1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then

                                cl1.chiffre3.Text = chiffre3g
                                cl1.chiffre4.Text = chiffre1d

                            Else

                                cl1.chiffre3.Text = chiffre1d
                                cl1.chiffre4.Text = chiffre3g

                            End If
                            cl1.signe2.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre3g > chiffre1d Then
                                    cl1.chiffre3.Text = chiffre3g
                                    cl1.chiffre4.Text = chiffre1d
                                Else
                                    cl1.chiffre3.Text = chiffre1d
                                    cl1.chiffre4.Text = chiffre3g
                                End If
                                cl1.signe2.Text = ":"

                            End If

                        End If
                    End If
                End If
            End If

            ' Row 3 pairs the upper neighbour's chiffre4b with this tile's chiffre1h under the
            ' same rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    cl1.chiffre5.Text = chiffre4b
                    cl1.chiffre6.Text = chiffre1h
                    cl1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            cl1.chiffre5.Text = chiffre4b
                            cl1.chiffre6.Text = chiffre1h
                        Else
                            cl1.chiffre5.Text = chiffre1h
                            cl1.chiffre6.Text = chiffre4b
                        End If
                        cl1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then

                                cl1.chiffre5.Text = chiffre4b
                                cl1.chiffre6.Text = chiffre1h

                            Else

                                cl1.chiffre5.Text = chiffre1h
                                cl1.chiffre6.Text = chiffre4b

                            End If
                            cl1.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    cl1.chiffre5.Text = chiffre4b
                                    cl1.chiffre6.Text = chiffre1h
                                Else
                                    cl1.chiffre5.Text = chiffre1h
                                    cl1.chiffre6.Text = chiffre4b
                                End If
                                cl1.signe3.Text = ":"
                            End If

                        End If
                    End If
                End If
            End If

            ' A row without a neighbour shows "/" in both number slots and in its result box, and
            ' the result box is disabled so it cannot be edited. The total is disabled only when
            ' both rows 2 and 3 are empty.
            If trd1 = 0 Then
                cl1.chiffre3.Text = "/"
                cl1.chiffre4.Text = "/"
                cl1.resultat2.Text = "/"
                cl1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                cl1.chiffre5.Text = "/"
                cl1.chiffre6.Text = "/"
                cl1.resultat3.Text = "/"
                cl1.resultat3.Enabled = False
            End If

            If trd1 = 0 And trh1 = 0 Then
                cl1.total.Text = "/"
                cl1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the two number slots of each filled row get nombrechiffre
            ' followed by " x" as a prefix label. Labels of blank rows keep the text the window
            ' starts with.
            If chiffremultiple = 1 Then
                cl1.m1.Text = nombrechiffre & " x"
                cl1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cl1.m3.Text = nombrechiffre & " x"
                    cl1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cl1.m5.Text = nombrechiffre & " x"
                    cl1.m6.Text = nombrechiffre & " x"
                End If


            End If
        End If

        ' Attempt 2 runs only when attempt 1 placed nothing, which here means no placed
        ' odd-numbered tile was within reach on the tile's left. The tile is snapped to the
        ' anchor's left minus 30, and the anchor's g side must be code 3 or 4. Success also sets
        ' the form field gauche to 1.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle16_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 165,
                                ' Top 104 give 165 − 170 = −5 and 104 − 100 = 4, both within ±10,
                                ' so the tile snaps to Left 170, Top 100.
                                If triangle16_2.Top - ctrl.Top <= 10 And triangle16_2.Top - ctrl.Top >= -10 And triangle16_2.Left - (ctrl.Left - 30) <= 10 And triangle16_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The anchor's g-side number goes to chiffre2g, which is
                                        ' separate from attempt 1's chiffre2d; row 1 of this
                                        ' attempt's window pairs it with chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle16_2.Top = ctrl.Top
                                        triangle16_2.Left = ctrl.Left - 30
                                        triangle16_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left

                                        Exit Sub


                                    End If


                                End If

                            End If
                        End If
                    Next

                Next
            Next


            ' Left neighbour for attempt 2: a placed tile exactly 30 pixels further left at the
            ' same top. Its d side must be code 1 or 4, and its number, chiffre3d, is paired with
            ' this tile's chiffre1g in row 2.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle16_2.Left - 30 = ctrl2.Left And triangle16_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle16_2.Top = triangle16_1.Top
                                            triangle16_2.Left = triangle16_1.Left
                                            triangle16_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' Upper neighbour for attempt 2, with the same rule as in attempt 1: a tile 53 pixels
            ' higher at the same left, b side code 2 or 4, and its number goes into chiffre4b for
            ' row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()

                                    If triangle16_2.Top - 53 = ctrl3.Top And triangle16_2.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle16_2.Top = triangle16_1.Top
                                            triangle16_2.Left = triangle16_1.Left
                                            triangle16_2.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next
                Next


            End If
            ' The overlap check is repeated because attempt 2 may have moved the tile to a new
            ' spot since the first check ran.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle16_2.Top = ctrl4.Top And triangle16_2.Left = ctrl4.Left And (ctrl4.Name <> "triangle16_2") Then


                                    triangle16_2.Enabled = True

                                    triangle16_2.Top = triangle16_1.Top
                                    triangle16_2.Left = triangle16_1.Left
                                    triangle16_2.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If
                    Next

                Next
            Next


            ' Window for attempt 2. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. Each row follows the same
            ' operation rules as in attempt 1.
            If trg2 = 1 Then
                'nombre à gauche dessus et résultat 3 inversé
                cl2 = New calculseul
                cl2.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then

                    cl2.chiffre1.Text = chiffre2g
                    cl2.chiffre2.Text = chiffre1d
                    cl2.signe1.Text = "+"
                Else
                    If operation = 2 Then

                        If chiffre2g > chiffre1d Then
                            cl2.chiffre1.Text = chiffre2g
                            cl2.chiffre2.Text = chiffre1d

                        Else
                            cl2.chiffre1.Text = chiffre1d
                            cl2.chiffre2.Text = chiffre2g
                        End If
                        cl2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then

                                cl2.chiffre1.Text = chiffre2g
                                cl2.chiffre2.Text = chiffre1d

                            Else

                                cl2.chiffre1.Text = chiffre1d
                                cl2.chiffre2.Text = chiffre2g

                            End If
                            cl2.signe1.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre2g > chiffre1d Then
                                    cl2.chiffre1.Text = chiffre2g
                                    cl2.chiffre2.Text = chiffre1d

                                Else
                                    cl2.chiffre1.Text = chiffre1d
                                    cl2.chiffre2.Text = chiffre2g
                                End If
                                cl2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        cl2.chiffre3.Text = chiffre3d
                        cl2.chiffre4.Text = chiffre1g
                        cl2.signe2.Text = "+"

                    Else
                        If operation = 2 Then

                            If chiffre3d > chiffre1g Then
                                cl2.chiffre3.Text = chiffre3d
                                cl2.chiffre4.Text = chiffre1g

                            Else
                                cl2.chiffre3.Text = chiffre1g
                                cl2.chiffre4.Text = chiffre3d
                            End If
                            cl2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)

                                If mul = 1 Then

                                    cl2.chiffre3.Text = chiffre3d
                                    cl2.chiffre4.Text = chiffre1g

                                Else

                                    cl2.chiffre3.Text = chiffre1g
                                    cl2.chiffre4.Text = chiffre3d

                                End If
                                cl2.signe2.Text = "x"
                            Else
                                If operation = 4 Then

                                    If chiffre3d > chiffre1g Then
                                        cl2.chiffre3.Text = chiffre3d
                                        cl2.chiffre4.Text = chiffre1g

                                    Else
                                        cl2.chiffre3.Text = chiffre1g
                                        cl2.chiffre4.Text = chiffre3d
                                    End If
                                    cl2.signe2.Text = ":"

                                End If

                            End If
                        End If
                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        cl2.chiffre5.Text = chiffre4b
                        cl2.chiffre6.Text = chiffre1h
                        cl2.signe3.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre4b > chiffre1h Then
                                cl2.chiffre5.Text = chiffre4b
                                cl2.chiffre6.Text = chiffre1h
                            Else
                                cl2.chiffre5.Text = chiffre1h
                                cl2.chiffre6.Text = chiffre4b
                            End If
                            cl2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)

                                If mul = 1 Then

                                    cl2.chiffre5.Text = chiffre4b
                                    cl2.chiffre6.Text = chiffre1h

                                Else

                                    cl2.chiffre5.Text = chiffre1h
                                    cl2.chiffre6.Text = chiffre4b

                                End If
                                cl2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        cl2.chiffre5.Text = chiffre4b
                                        cl2.chiffre6.Text = chiffre1h
                                    Else
                                        cl2.chiffre5.Text = chiffre1h
                                        cl2.chiffre6.Text = chiffre4b
                                    End If
                                    cl2.signe3.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If

                ' Empty rows are blanked and disabled in the same way as in the first window.
                If trd2 = 0 Then
                    cl2.chiffre3.Text = "/"
                    cl2.chiffre4.Text = "/"
                    cl2.resultat2.Text = "/"
                    cl2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    cl2.chiffre5.Text = "/"
                    cl2.chiffre6.Text = "/"
                    cl2.resultat3.Text = "/"
                    cl2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    cl2.total.Text = "/"
                    cl2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    cl2.m1.Text = nombrechiffre & " x"
                    cl2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cl2.m3.Text = nombrechiffre & " x"
                        cl2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cl2.m5.Text = nombrechiffre & " x"
                        cl2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' Attempt 3 runs only when neither side placement happened. The tile is snapped 53 pixels
        ' below an anchor at the same left, and the anchor's b side, which must be code 2 or 4,
        ' meets this tile's chiffre1h.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle16_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()


                                ' The 53 offset is subtracted before the ±10 test. Example: an
                                ' anchor at Top 100, Left 200 and a drop at Top 160, Left 195 give
                                ' 160 − 100 − 53 = 7 and 195 − 200 = −5, so the tile snaps to Top
                                ' 153, Left 200.
                                If triangle16_2.Top - ctrl.Top - 53 <= 10 And triangle16_2.Top - ctrl.Top - 53 >= -10 And triangle16_2.Left - ctrl.Left <= 10 And triangle16_2.Left - ctrl.Left >= -10 Then


                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"


                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' Unlike the side snaps, this snap keeps the anchor's left
                                        ' unchanged and only moves the top.
                                        triangle16_2.Top = ctrl.Top + 53
                                        triangle16_2.Left = ctrl.Left
                                        triangle16_2.Enabled = False
                                        trg3 = 1
                                    Else

                                        ' An anchor within reach above but with a b-side code
                                        ' other than 2 or 4 sends the tile home and ends the
                                        ' release; no attempt follows this one.
                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Left neighbour for attempt 3: a placed tile exactly 30 pixels left at the snapped
            ' top, with d side code 1 or 4. Its number goes into chiffre3d for row 2, against
            ' chiffre1g.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle16_2.Left - 30 = ctrl2.Left And triangle16_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle16_2.Top = triangle16_1.Top
                                            triangle16_2.Left = triangle16_1.Left
                                            triangle16_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' Right neighbour for attempt 3: a placed tile exactly 30 pixels right, with g side
            ' code 3 or 4. Its number goes into chiffre4g and becomes row 3's partner for
            ' chiffre1d, so in this attempt row 3 is a side pairing rather than the upper one used
            ' by the other attempts.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle16_2.Left + 30 = ctrl3.Left And triangle16_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle16_2.Top = triangle16_1.Top
                                            triangle16_2.Left = triangle16_1.Left
                                            triangle16_2.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' The overlap check runs a third time at the position attempt 3 may have set.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle16_2.Top = ctrl4.Top And triangle16_2.Left = ctrl4.Left And (ctrl4.Name <> "triangle16_2") Then


                                    triangle16_2.Enabled = True

                                    triangle16_2.Top = triangle16_1.Top
                                    triangle16_2.Left = triangle16_1.Left
                                    triangle16_2.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' Window for attempt 3. Row 1 is chiffre2b with chiffre1h, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4g with chiffre1d.
            If trg3 = 1 Then
                'nombre à gauche dessous et résultat 3 inversé
                cl3 = New calculseul
                cl3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    cl3.chiffre1.Text = chiffre2b
                    cl3.chiffre2.Text = chiffre1h
                    cl3.signe1.Text = "+"
                Else
                    If operation = 2 Then

                        If chiffre2b > chiffre1h Then
                            cl3.chiffre1.Text = chiffre2b
                            cl3.chiffre2.Text = chiffre1h

                        Else
                            cl3.chiffre1.Text = chiffre1h
                            cl3.chiffre2.Text = chiffre2b
                        End If
                        cl3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then

                                cl3.chiffre1.Text = chiffre2b
                                cl3.chiffre2.Text = chiffre1h

                            Else

                                cl3.chiffre1.Text = chiffre1h
                                cl3.chiffre2.Text = chiffre2b

                            End If
                            cl3.signe1.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre2b > chiffre1h Then
                                    cl3.chiffre1.Text = chiffre2b
                                    cl3.chiffre2.Text = chiffre1h

                                Else
                                    cl3.chiffre1.Text = chiffre1h
                                    cl3.chiffre2.Text = chiffre2b
                                End If
                                cl3.signe1.Text = ":"

                            End If
                        End If
                    End If
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        cl3.chiffre3.Text = chiffre3d
                        cl3.chiffre4.Text = chiffre1g
                        cl3.signe2.Text = "+"

                    Else
                        If operation = 2 Then

                            If chiffre3d > chiffre1g Then
                                cl3.chiffre3.Text = chiffre3d
                                cl3.chiffre4.Text = chiffre1g

                            Else
                                cl3.chiffre3.Text = chiffre1g
                                cl3.chiffre4.Text = chiffre3d
                            End If
                            cl3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)

                                If mul = 1 Then

                                    cl3.chiffre3.Text = chiffre3d
                                    cl3.chiffre4.Text = chiffre1g

                                Else

                                    cl3.chiffre3.Text = chiffre1g
                                    cl3.chiffre4.Text = chiffre3d

                                End If
                                cl3.signe2.Text = "x"
                            Else
                                If operation = 4 Then

                                    If chiffre3d > chiffre1g Then
                                        cl3.chiffre3.Text = chiffre3d
                                        cl3.chiffre4.Text = chiffre1g

                                    Else
                                        cl3.chiffre3.Text = chiffre1g
                                        cl3.chiffre4.Text = chiffre3d
                                    End If
                                    cl3.signe2.Text = ":"

                                End If

                            End If
                        End If
                    End If
                End If

                ' Row 3 uses trh3, which here records the right neighbour, so the flag names do
                ' not map to the same direction in every attempt.
                If trh3 = 1 Then

                    If operation = 1 Then
                        cl3.chiffre5.Text = chiffre4g
                        cl3.chiffre6.Text = chiffre1d
                        cl3.signe3.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre4g > chiffre1d Then
                                cl3.chiffre5.Text = chiffre4g
                                cl3.chiffre6.Text = chiffre1d
                            Else
                                cl3.chiffre5.Text = chiffre1d
                                cl3.chiffre6.Text = chiffre4g
                            End If

                            cl3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)

                                If mul = 1 Then

                                    cl3.chiffre5.Text = chiffre4g
                                    cl3.chiffre6.Text = chiffre1d

                                Else

                                    cl3.chiffre5.Text = chiffre1d
                                    cl3.chiffre6.Text = chiffre4g

                                End If
                                cl3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        cl3.chiffre5.Text = chiffre4g
                                        cl3.chiffre6.Text = chiffre1d
                                    Else
                                        cl3.chiffre5.Text = chiffre1d
                                        cl3.chiffre6.Text = chiffre4g
                                    End If
                                    cl3.signe3.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If

                ' The total box stays enabled if either neighbour row is filled; it is disabled
                ' only when both are empty.
                If trd3 = 0 Then
                    cl3.chiffre3.Text = "/"
                    cl3.chiffre4.Text = "/"
                    cl3.resultat2.Text = "/"
                    cl3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    cl3.chiffre5.Text = "/"
                    cl3.chiffre6.Text = "/"
                    cl3.resultat3.Text = "/"
                    cl3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    cl3.total.Text = "/"
                    cl3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    cl3.m1.Text = nombrechiffre & " x"
                    cl3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cl3.m3.Text = nombrechiffre & " x"
                        cl3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cl3.m5.Text = nombrechiffre & " x"
                        cl3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ''''''''''''''''''''''''' PAS de chiffre pris ''''''''''''''''''''

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No attempt placed the tile, either because no placed tile was within reach or
            ' because the drop was too low, so it returns to triangle16_1's position. Enabled is
            ' left as it was.
            triangle16_2.Top = triangle16_1.Top
            triangle16_2.Left = triangle16_1.Left
        End If

        '''''''''''''''''''''''''''' Compteur de triangles ''''''''''''''''''

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' At most one of the three anchor flags can be 1, and here at least one is, so each
            ' successful release adds exactly one to compteurtriangle, and compteur shows the new
            ' count. Failed releases never count, because they either exit earlier or leave all
            ' three flags at 0.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub


End Class
