' Decides where the draggable piece triangle31_2 lands when the mouse is released over Panel1, and
' builds arithmetic exercises from the numbers on the edges it touches. Button code 2 swaps it for
' triangle31_3. Otherwise up to three placements are tried in turn: next to a placed piece on its
' left, next to one on its right, then under one above it, each tried only when the earlier ones
' matched nothing. Each attempt scans controls named triangleN_M, checks colour codes through
' couleur_triangle and reads edge numbers through chiffrage, passing keys and results through
' shared form fields. A successful placement opens a calculseul window and raises
' compteurtriangle, while a colour mismatch or an overlap sends the piece back to triangle31_1's
' position and stops.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lookups rely on form-level fields shared with couleur_triangle and chiffrage. Each one
    ''' writes a key into couleur1 or chiffre, calls the helper, then reads couleur, chiffred,
    ''' chiffreg or chiffreb, so the key has to be assigned right before each call.
    ''' </summary>
    Private Sub triangle31_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_2.MouseUpEvent
        ' Button code 2 hides this piece, shows triangle31_3 and brings it to the front, then
        ' returns before any flag reset or placement. For that button the counter and the shared
        ' fields stay untouched.
        If e.button = 2 Then
            triangle31_2.Visible = False
            triangle31_3.Visible = True
            triangle31_3.BringToFront()
            Exit Sub
        End If

        ' Only button code 1 clears _mouseDown. Any code other than 2 still runs the whole
        ' placement logic below.
        If e.button = 1 Then _mouseDown = False

        ' Each attempt has three flags: trgN for the main neighbour that fixes the position, and
        ' trdN and trhN for extra neighbours. They must start at 0 because later blocks test them
        ' to decide which attempts run, which exercise rows are filled and whether the counter
        ' moves.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed numbers on this piece's own three edges. Every exercise pairs chiffre1g with a
        ' neighbour's d value, chiffre1d with a g value and chiffre1h with a b value.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1h = 2


        ' First attempt: find a placed piece this one can sit 30 pixels to the right of. Names run
        ' from triangle1_1 to triangle61_5 with odd second numbers only, so triangle31_2 itself is
        ' never a candidate here.
        For a = 1 To 61
            For b = 1 To 5 Step 2


                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                ' Panel1.Controls is searched linearly for every generated name. The loops keep
                ' going after a match, so a later candidate within tolerance of the new position
                ' can move the piece again and overwrite chiffre2d.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then


                        ' A disabled control counts as already placed, the same mark this handler
                        ' puts on the piece once it snaps. The height test allows snapping only
                        ' while the piece's Top is above socle1's Top by more than triangle1_1's
                        ' height. For example, socle1.Top 500 and height 50 require a Top below
                        ' 450.
                        If ctrl.Enabled = False And triangle31_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", and a
                            ' length of 12 just takes the rest of the name. So triangle12_3 gives
                            ' the key coul12_3d, naming the candidate's d edge.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The drop must fall in a box of ±10 around the snap point (ctrl.Left
                            ' + 30, ctrl.Top). For example, with ctrl at Left 200, Top 100 and a
                            ' release at Left 238, Top 105: 238 − 230 = 8 and 105 − 100 = 5, so
                            ' the piece snaps to Left 230, Top 100.
                            If triangle31_2.Top - ctrl.Top <= 10 And triangle31_2.Top - ctrl.Top >= -10 And triangle31_2.Left - (ctrl.Left + 30) <= 10 And triangle31_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Inside the tolerance box, only colour codes 1 or 4 accept the
                                ' neighbour. Any other code rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage is given the same d key as the colour check, so
                                    ' chiffred holds the neighbour's d edge number. It is kept in
                                    ' chiffre2d for the exercise's first row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping makes the position exact, which the later neighbour
                                    ' and overlap tests depend on because they compare with
                                    ' equality instead of a tolerance.
                                    triangle31_2.Top = ctrl.Top
                                    triangle31_2.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed, the same mark this
                                    ' handler looks for on candidate pieces.
                                    triangle31_2.Enabled = False


                                    ' trg1 = 1 unlocks the extra-neighbour scans and the first
                                    ' exercise window, and it skips attempts two and three.
                                    trg1 = 1

                                Else
                                    ' A colour mismatch puts the piece back at triangle31_1's
                                    ' position and ends the handler. The flags are still 0 for
                                    ' this drop, so no window opens and the counter does not move.
                                    triangle31_2.Top = triangle31_1.Top
                                    triangle31_2.Left = triangle31_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' Extra neighbour for attempt one: a placed piece exactly 30 pixels to the right at the
        ' same Top. Its g edge faces this piece, so the g key is used and colour codes 3 or 4 are
        ' accepted.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    ' Every placed odd-numbered piece is tested. Each one found at the exact
                    ' offset either sets trd1 or rejects the drop.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality means the neighbour must already sit on the same
                                ' grid. A piece off by even one pixel is ignored rather than
                                ' rejected.
                                If triangle31_2.Left + 30 = ctrl2.Left And triangle31_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()

                                        ' The neighbour's g number becomes the left operand source
                                        ' of row two, paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' This rejection also re-enables the piece, undoing the
                                        ' Enabled = False set during the snap, so it can be
                                        ' dragged again.
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left

                                        triangle31_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next


        End If
        If trg1 = 1 Then


            ' Third neighbour for attempt one: a placed piece directly above. Its b edge is read
            ' with colour codes 2 or 4, and its number goes into chiffre4b.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()


                                ' Top − 53 equal to the candidate's Top means the candidate sits
                                ' exactly one row above. For example, a piece at Top 153 matches a
                                ' candidate at Top 100 with the same Left.
                                If triangle31_2.Top - 53 = ctrl3.Top And triangle31_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()

                                        ' chiffre4b is shared by attempts one and two. Whichever
                                        ' attempt runs last fills it before its window reads it.
                                        chiffre4b = chiffreb


                                        trh1 = 1


                                    Else
                                        ' A wrong colour on the upper neighbour undoes the snap
                                        ' just like a wrong side colour, even though the main
                                        ' neighbour matched.
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left
                                        triangle31_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next

                Next
            Next
        End If

        'triangles réversibles
        For h = 1 To 61
            ' Overlap check: a disabled piece with an even second number (triangleN_2, _4 or _6)
            ' at exactly the same Top and Left sends this piece home and exits before any window
            ' or counter change. This runs even when attempt one matched nothing. The name test
            ' excludes the piece itself, because once snapped it is disabled and falls in this
            ' even-numbered range.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle31_2.Top = ctrl4.Top And triangle31_2.Left = ctrl4.Left And ctrl4.Name <> "triangle31_2" Then


                                ' Enabled is set both before and after the move. The piece ends
                                ' enabled and back at triangle31_1's position.
                                triangle31_2.Enabled = True
                                triangle31_2.Top = triangle31_1.Top
                                triangle31_2.Left = triangle31_1.Left
                                triangle31_2.Enabled = True


                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Attempt one succeeded. A fresh calculseul window is filled: row one always comes from
        ' the main neighbour, and rows two and three only when trd1 and trh1 are set.
        If trg1 = 1 Then

            'trianglesimple

            Dim calculseul1 As New calculseul
            ' Show comes before the fields are set, so the labels are written while the window is
            ' already open.
            calculseul1.Show()
            ' operation selects the exercise. Value 1 shows the pair as listed with "+". Values 2
            ' and 4 put the larger value first for "-" and ":". Value 3 picks the order at random
            ' for "x". Any other value leaves the row's labels as calculseul creates them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For example, with chiffre2d 2 and chiffre1g 8 the test fails, so 8 goes in
                ' chiffre1 and 2 in chiffre2, and the window shows 8 - 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2. For example, 0.7 gives Int(2.4) = 2, which puts
                ' chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. With 8 and 2 the row
                ' reads 8 : 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = ":"

            End If


            'trianglesimple

            If trd1 = 1 Then
                ' Row two pairs the right-hand neighbour's g number (chiffre3g) with chiffre1d,
                ' following the same operation rules as row one.
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' With chiffre3g 5 and chiffre1d 2, the neighbour's 5 stays first.
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"

                End If


            End If

            ' Row three pairs the upper neighbour's b number (chiffre4b) with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so the rows of one "x" exercise can be
                    ' ordered differently.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"

                End If


            End If



            ' A row with no neighbour shows "/" in both operands and in its result field, and that
            ' field is disabled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False

            End If

            ' Row three is blanked independently of row two, so either extra row can be missing on
            ' its own.
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False

            End If

            ' With only row one filled, the total field is blanked with "/" and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each filled operand gets the label nombrechiffre followed
            ' by " x". Rows marked "/" keep their m labels as they were.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        ' Attempt two runs only when attempt one found no left neighbour. The piece may then sit
        ' 30 pixels to the left of a placed piece, matching that piece's g edge with colour codes
        ' 3 or 4.
        If trg1 = 0 Then

            'deuxième opération

            For a = 1 To 61
                For b = 1 To 5 Step 2


                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle31_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The box is centred on ctrl.Left − 30. For example, ctrl at Left
                                ' 200 and a release at Left 175 gives 175 − 170 = 5, which is
                                ' inside ±10.
                                If triangle31_2.Top - ctrl.Top <= 10 And triangle31_2.Top - ctrl.Top >= -10 And triangle31_2.Left - (ctrl.Left - 30) <= 10 And triangle31_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()

                                        ' The main neighbour's g number goes into chiffre2g, which
                                        ' is paired with chiffre1d in row one of this attempt's
                                        ' window.
                                        chiffre2g = chiffreg

                                        triangle31_2.Top = ctrl.Top
                                        triangle31_2.Left = ctrl.Left - 30

                                        triangle31_2.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only here and is not read again inside
                                        ' this handler.
                                        gauche = 1

                                    Else
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Extra neighbour for attempt two: a placed piece exactly 30 pixels to the left. Its d
            ' edge must have colour code 1 or 4, and its number goes into chiffre3d.
            If trg2 = 1 Then

                'trianglemoyen

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Equality again relies on the snap having aligned the piece
                                    ' exactly to the main neighbour's row.
                                    If triangle31_2.Left - 30 = ctrl2.Left And triangle31_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left

                                            triangle31_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            'trianglesimple

            If trg2 = 1 Then

                ' The upper neighbour for attempt two uses the same 53-pixel test and b edge as
                ' attempt one, and overwrites chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()


                                    If triangle31_2.Top - 53 = ctrl3.Top And triangle31_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()

                                            chiffre4b = chiffreb


                                            trh2 = 1


                                        Else
                                            ' Rejection here re-enables the piece, so a failed
                                            ' upper match leaves it draggable again.
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            triangle31_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next

                    Next
                Next
            End If

            'triangles réversibles
            For h = 1 To 61
                ' The overlap scan is repeated for the position chosen by attempt two. When
                ' attempt two matched nothing, the piece is still where it was dropped and that
                ' spot is checked instead.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle31_2.Top = ctrl4.Top And triangle31_2.Left = ctrl4.Left And ctrl4.Name <> "triangle31_2" Then

                                    triangle31_2.Enabled = True
                                    triangle31_2.Top = triangle31_1.Top
                                    triangle31_2.Left = triangle31_1.Left
                                    triangle31_2.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'affichage opération

            If trg2 = 1 Then
                'trianglesimple

                Dim calculseul2 As New calculseul
                ' Rows for attempt two: chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
                ' chiffre4b with chiffre1h.
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger first again. With chiffre2g 7 and chiffre1d 2, row one reads 7 - 2.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = ":"

                End If

                'trianglesimple

                If trd2 = 1 Then

                    ' Row two pairs the left neighbour's d number with this piece's chiffre1g.
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"

                    End If


                End If

                ' Row three pairs chiffre4b, now filled by this attempt's upper scan, with
                ' chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"

                    End If


                End If

                ' Rows without a neighbour are blanked and locked the same way as in attempt one.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False

                End If

                ' The total is locked only when both extra rows are empty.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False

                End If
                ' The multiplier labels follow the same rule as attempt one, limited to filled
                ' rows.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        'triangle 3


        If trg1 = 0 And trg2 = 0 Then


            'troisieme opération

            For a = 1 To 61
                ' Attempt three runs only when neither side attempt matched. The piece may sit 53
                ' pixels below a placed piece, matching that piece's b edge with colour codes 2 or
                ' 4.
                For b = 1 To 5 Step 2


                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle31_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The box is centred on (ctrl.Left, ctrl.Top + 53). For example,
                                ' ctrl at Top 100 and a release at Top 160 gives 160 − 100 − 53 =
                                ' 7, which is inside ±10, so Top becomes 153.
                                If triangle31_2.Top - ctrl.Top - 53 <= 10 And triangle31_2.Top - ctrl.Top - 53 >= -10 And (triangle31_2.Left - ctrl.Left <= 10 And triangle31_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()

                                        ' The upper neighbour's b number goes into chiffre2b,
                                        ' paired with chiffre1h in row one.
                                        chiffre2b = chiffreb

                                        ' The piece is placed exactly one row (53 pixels) below
                                        ' the candidate, on the same Left.
                                        triangle31_2.Top = ctrl.Top + 53
                                        triangle31_2.Left = ctrl.Left

                                        triangle31_2.Enabled = False

                                        trg3 = 1

                                    Else
                                        ' As in the earlier attempts, a colour mismatch inside the
                                        ' box returns the piece and ends the handler with no
                                        ' counter change.
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then

                'trianglemoyen

                For c = 1 To 61
                    ' Side neighbour on the left (Left − 30) for attempt three. Its d edge must
                    ' have colour code 1 or 4, and its number goes into chiffre3d.
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle31_2.Left - 30 = ctrl2.Left And triangle31_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            ' A wrong colour here undoes the downward snap and
                                            ' re-enables the piece.
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left

                                            triangle31_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next


            End If
            'trianglesimple
            If trg3 = 1 Then


                ' Side neighbour on the right (Left + 30). Its g edge must have colour code 3 or
                ' 4, and its number goes into chiffre4g. Although this is a side neighbour, it
                ' sets trh3, so it fills row three.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()


                                    ' Equality test against the snapped position. For example, a
                                    ' piece at Left 230 matches a candidate at Left 260 with the
                                    ' same Top.
                                    If triangle31_2.Left + 30 = ctrl3.Left And triangle31_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            ' Rejection restores triangle31_1's position and
                                            ' re-enables the piece before leaving.
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            triangle31_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next

                    Next
                Next
            End If

            'triangles réversibles

            For h = 1 To 61
                ' The overlap scan is repeated for attempt three's position. This is the last
                ' chance to reject the drop before the window opens.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle31_2.Top = ctrl4.Top And triangle31_2.Left = ctrl4.Left And ctrl4.Name <> "triangle31_2" Then

                                    triangle31_2.Enabled = True
                                    triangle31_2.Top = triangle31_1.Top
                                    triangle31_2.Left = triangle31_1.Left
                                    triangle31_2.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If


                    Next
                Next
            Next

            'affichage opération

            If trg3 = 1 Then

                'trianglesimple

                Dim calculseul3 As New calculseul
                ' Rows for attempt three: chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
                ' chiffre4g with chiffre1d.
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger first for subtraction. With chiffre2b 3 and chiffre1h 2, row one
                    ' reads 3 - 2.
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If

                    calculseul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If

                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If

                    calculseul3.signe1.Text = ":"

                End If

                'trianglesimple

                If trd3 = 1 Then
                    ' Row two pairs the left neighbour's d number with chiffre1g.
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"

                    End If


                End If

                ' Row three pairs the right neighbour's g number (chiffre4g) with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"

                    End If

                End If

                ' Empty rows are blanked and locked, and the total is locked when both are empty.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False

                End If
                ' Multiplier labels are applied only to the filled rows of attempt three.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        ' When no attempt placed the piece, including a drop far from every placed piece, it
        ' returns to triangle31_1's position. Enabled is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_2.Top = triangle31_1.Top
            triangle31_2.Left = triangle31_1.Left
        End If

        'compteur

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle counts successful placements and is shown in compteur. The earlier
            ' Exit Sub paths skip this, so rejected drops and overlaps are not counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


    End Sub
End Class
