' Handles the release of the draggable piece triangle45_4 on Panel1. A right click swaps it for
' triangle45_5, and other releases try to snap it against pieces already fixed on the board. The
' search runs in up to three phases. Each phase anchors the piece to a different neighbour (one 30
' pixels to its left, one 30 pixels to its right, or one 53 pixels above it) and then tests the
' two remaining sides, and a later phase runs only when the earlier ones found no anchor. Each
' accepted neighbour adds one number pair to a new calculseul form, paired with the piece's own
' edge numbers 8, 2 and 2. A rejected colour, or an overlap with another placed piece of the
' even-suffixed series, sends the piece back to triangle45_1's position and ends the handler.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Every phase has the same shape. It finds an anchor among placed odd-suffixed pieces within
    ''' 10 pixels and snaps onto it, tests two other sides for exact contact, and undoes the drop if
    ''' a placed even-suffixed piece already sits on that spot. It then opens a calculseul form with
    ''' one operation row per touching side. The anchor flag (trg1, trg2 or trg3) and the two side
    ''' flags of that phase decide which rows get numbers and which are crossed out with "/".
    ''' </summary>
    Private Sub triangle45_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_4.MouseUpEvent
        ' The right button hides this piece and shows triangle45_5 in front. The handler leaves
        ' here, so the placement tests below do not run for triangle45_4.
        If e.button = 2 Then
            triangle45_4.Visible = False
            triangle45_5.Visible = True
            triangle45_5.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left-button release clears _mouseDown. Any button value other than 1 or 2
            ' leaves it unchanged but still runs all the placement tests below.
            _mouseDown = 0
        End If

        ' All nine flags are cleared on every release because every later block is gated on them.
        ' In each phase, the g flag marks the anchor and the d and h flags mark the two extra
        ' contacts. Values left over from a previous drop would enable phases, form rows and the
        ' counter that this drop never earned.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own edge numbers, written again on each release because the
        ' calculation blocks read these shared fields. A neighbour whose "d" number touches the
        ' piece is paired with 8 (chiffre1g). A neighbour whose "g" number touches it is paired
        ' with 2 (chiffre1d), and one whose "b" number touches it is paired with 2 (chiffre1h).
        chiffre1g = 8
        chiffre1d = 2
        chiffre1h = 2

        'test du triangle de gauche
        For a = 1 To 61

            ' Only the odd suffixes 1, 3 and 5 are generated here, so neighbours come from the
            ' other series and this piece's own name, "triangle45_4", is never produced. The even
            ' series is checked only in the overlap test further down.
            For b = 1 To 5 Step 2

                ' For a = 12 and b = 3 this gives "triangle12_3". Each of the 183 generated names
                ' is compared with the name of every control in Panel1.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a placed piece, which matches this handler
                        ' disabling itself once it snaps. The height guard accepts the drop only
                        ' above the base by more than one triangle1_1 height. For example, with
                        ' socle1.Top = 400 and a height of 53, the piece's Top must be below 347.
                        If ctrl.Enabled = 0 And triangle45_4.Top < socle1.Top - triangle1_1.Height Then

                            ' "triangle" has 8 characters, so Mid from character 9 returns the
                            ' numeric suffix; the length 12 just runs past the end. "triangle12_3"
                            ' gives "12_3", so couleur1 becomes "coul12_3d". The trailing letter
                            ' chooses the neighbour's side: d, g or b.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is tested right after this call, so the call is relied on to
                            ' leave in couleur the colour belonging to the key in couleur1.
                            couleur_triangle()


                            ' The neighbour is expected 30 pixels to the left at the same height,
                            ' with 10 pixels of slack each way. For example, with ctrl at Left
                            ' 100, Top 200, a drop at Left 135, Top 195 gives 135 - 130 = 5 and
                            ' 195 - 200 = -5. Both are within ±10, so it matches.
                            If (triangle45_4.Top - ctrl.Top <= 10 And triangle45_4.Top - ctrl.Top >= -10) And (triangle45_4.Left - (ctrl.Left + 30) <= 10 And triangle45_4.Left - (ctrl.Left + 30) >= -10) Then 'test si l'enfant est placé au bon endroit par rapport au socle

                                ' On a "d" side only colours 2 and 4 fit. A nearby piece with any
                                ' other colour does not get skipped: it rejects the whole drop.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage takes its key from chiffre, and its result is read
                                    ' from chiffred. The value is copied into chiffre2d at once
                                    ' because every later chiffrage call reuses the same fields.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates matters. The side tests that
                                    ' follow use exact equality, with no tolerance, so they only
                                    ' match pieces that sit on the same grid. In the example
                                    ' above, the piece moves to Left 130, Top 200.
                                    triangle45_4.Top = ctrl.Top
                                    triangle45_4.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed. Placed is the state
                                    ' this handler itself requires of a neighbour.
                                    triangle45_4.Enabled = False

                                    ' trg1 lets the side tests and the phase-1 form run, and it
                                    ' keeps phases 2 and 3 from running. The scan still continues,
                                    ' so a later matching control is tested against the snapped
                                    ' coordinates.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece to the spot held by
                                    ' triangle45_1 and leaves the handler before any form opens or
                                    ' the counter changes.
                                    triangle45_4.Top = triangle45_1.Top
                                    triangle45_4.Left = triangle45_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The side tests run only after a snap, because their exact equality depends on the piece
        ' already being aligned.
        If trg1 = 1 Then
            'test du triangle de droite
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = 0 Then

                                ' A neighbour on the right touches with its "g" side, so that key
                                ' is used for both the colour and the number.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' The neighbour must be exactly 30 pixels to the right at the same
                                ' Top. If the piece sits at Left 130, Top 200, only a placed piece
                                ' at Left 160, Top 200 matches.
                                If triangle45_4.Left + 30 = ctrl2.Left And triangle45_4.Top = ctrl2.Top Then

                                    ' A "g" side accepts any of the colours 1 to 4. Any other
                                    ' value that couleur_triangle leaves rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g later forms the second row of the form
                                        ' together with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1


                                    Else
                                        ' This rejection happens after the snap disabled the
                                        ' piece, so the piece is moved back and re-enabled.
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left

                                        ' Without re-enabling, the piece would still count as a
                                        ' placed neighbour (Enabled = 0) at the hiding spot.
                                        triangle45_4.Enabled = True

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

            'test du triangle du bas
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)


                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = 0 Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()

                                ' The tested piece sits exactly 53 pixels higher in the same
                                ' column. A piece at Top 200, Left 130 matches a placed piece at
                                ' Top 147, Left 130.
                                If triangle45_4.Top - 53 = ctrl3.Top And triangle45_4.Left = ctrl3.Left Then

                                    ' A "b" side accepts only colours 1 and 4.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b is the field used for the third row in phases
                                        ' 1 and 2, paired with chiffre1h.
                                        chiffre4b = chiffreb

                                        trh1 = 1


                                    Else
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left

                                        triangle45_4.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'remise à zero du triangle bleu----------------------

        For h = 1 To 61
            ' The even suffixes 2, 4 and 6 form this piece's own series, so the loop also produces
            ' "triangle45_4". The name test on the next condition keeps the piece from matching
            ' itself.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = 0 Then

                            ' The match needs exactly the same Top and Left, so it finds another
                            ' placed piece of the same series on the spot the piece now holds.
                            ' This test also runs when nothing was anchored; in that case the
                            ' piece's position is still the unsnapped drop position.
                            If triangle45_4.Top = ctrl4.Top And triangle45_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle45_4" Then

                                ' The overlap undoes the drop and leaves before any calculation
                                ' form opens or the counter changes. Flags and number fields set
                                ' above are then left unused.
                                triangle45_4.Enabled = 1
                                triangle45_4.Top = triangle45_1.Top
                                triangle45_4.Left = triangle45_1.Left
                                triangle45_4.Enabled = 1


                                Exit Sub
                            End If

                        End If
                    End If

                Next
            Next
        Next
        '@@@@@@@@@@@@

        'verification et calcul pour le triangle gauche

        If trg1 = 1 Then

            ' Each accepted drop creates and shows its own calculseul window. Show does not wait,
            ' so the fields are filled while the window is already open.
            Dim calc0 As New calculseul
            calc0.Show()


            ' The operation codes are: 1 for addition, 2 for subtraction, 3 for multiplication and
            ' 4 for division. Each code fixes the sign text and the order of the two numbers.
            If operation = 1 Then
                calc0.chiffre1.Text = chiffre2d
                calc0.chiffre2.Text = chiffre1g
                calc0.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. With chiffre2d = 5 and chiffre1g = 8,
                ' the test 5 > 8 fails, so the row reads 8 - 5.
                If chiffre2d > chiffre1g Then
                    calc0.chiffre1.Text = chiffre2d
                    calc0.chiffre2.Text = chiffre1g
                Else
                    calc0.chiffre1.Text = chiffre1g
                    calc0.chiffre2.Text = chiffre2d
                End If
                calc0.signe1.Text = "-"
            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 falls in [1, 3) and Int gives 1
                ' or 2. The order of the two factors is therefore a coin toss. Randomize reseeds
                ' the generator before each draw.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calc0.chiffre1.Text = chiffre2d
                    calc0.chiffre2.Text = chiffre1g
                Else
                    calc0.chiffre1.Text = chiffre1g
                    calc0.chiffre2.Text = chiffre2d
                End If
                calc0.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first. With 2 and 8 the row reads 8 : 2.
                If chiffre2d > chiffre1g Then
                    calc0.chiffre1.Text = chiffre2d
                    calc0.chiffre2.Text = chiffre1g
                Else
                    calc0.chiffre1.Text = chiffre1g
                    calc0.chiffre2.Text = chiffre2d
                End If
                calc0.signe1.Text = ":"
            End If

            ' The second row of the form belongs to the right-hand contact. It pairs the
            ' neighbour's "g" number (chiffre3g) with this piece's chiffre1d, using the same four
            ' operation rules.
            If trd1 = 1 Then

                If operation = 1 Then
                    calc0.chiffre3.Text = chiffre3g
                    calc0.chiffre4.Text = chiffre1d
                    calc0.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc0.chiffre3.Text = chiffre3g
                        calc0.chiffre4.Text = chiffre1d
                    Else
                        calc0.chiffre3.Text = chiffre1d
                        calc0.chiffre4.Text = chiffre3g
                    End If
                    calc0.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc0.chiffre3.Text = chiffre3g
                        calc0.chiffre4.Text = chiffre1d
                    Else
                        calc0.chiffre3.Text = chiffre1d
                        calc0.chiffre4.Text = chiffre3g
                    End If
                    calc0.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc0.chiffre3.Text = chiffre3g
                        calc0.chiffre4.Text = chiffre1d
                    Else
                        calc0.chiffre3.Text = chiffre1d
                        calc0.chiffre4.Text = chiffre3g
                    End If
                    calc0.signe2.Text = ":"
                End If
            End If

            ' The third row belongs to the contact 53 pixels above. It pairs the neighbour's "b"
            ' number (chiffre4b) with chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then
                    calc0.chiffre5.Text = chiffre4b
                    calc0.chiffre6.Text = chiffre1h
                    calc0.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc0.chiffre5.Text = chiffre4b
                        calc0.chiffre6.Text = chiffre1h
                    Else
                        calc0.chiffre5.Text = chiffre1h
                        calc0.chiffre6.Text = chiffre4b
                    End If
                    calc0.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc0.chiffre5.Text = chiffre4b
                        calc0.chiffre6.Text = chiffre1h
                    Else
                        calc0.chiffre5.Text = chiffre1h
                        calc0.chiffre6.Text = chiffre4b
                    End If
                    calc0.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc0.chiffre5.Text = chiffre4b
                        calc0.chiffre6.Text = chiffre1h
                    Else
                        calc0.chiffre5.Text = chiffre1h
                        calc0.chiffre6.Text = chiffre4b
                    End If
                    calc0.signe3.Text = ":"
                End If
            End If
            '@@@@@@@@@@@@@@@@@

            If trd1 = 0 Then

                ' A row with no contact is crossed out with "/". Its result box is disabled so it
                ' cannot be filled in.
                calc0.chiffre3.Text = "/"
                calc0.chiffre4.Text = "/"
                calc0.resultat2.Text = "/"


                calc0.resultat2.Enabled = False
            End If

            If trh1 = 0 Then

                ' The third row is crossed out in the same way when no piece touches 53 pixels
                ' above.
                calc0.chiffre5.Text = "/"
                calc0.chiffre6.Text = "/"
                calc0.resultat3.Text = "/"


                calc0.resultat3.Enabled = False
            End If

            If trd1 = 0 And trh1 = 0 Then


                ' The total is disabled only when both extra rows are missing, so a drop with a
                ' single anchor pair gets no total.
                calc0.total.Text = "/"

                calc0.total.Enabled = False

            End If
            '@@@@@@@@@@@@@@@

            'affichage choix
            If chiffremultiple = 1 Then

                ' When chiffremultiple is 1, each label shows nombrechiffre followed by " x";
                ' nombrechiffre = 3 gives "3 x". m1 and m2 always get this text, m3 and m4 only
                ' with a right contact, and m5 and m6 only with a contact above.
                calc0.m1.Text = nombrechiffre & " x"
                calc0.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calc0.m3.Text = nombrechiffre & " x"
                    calc0.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then

                    calc0.m5.Text = nombrechiffre & " x"
                    calc0.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If


        '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

        If trg1 = 0 Then   'si rien n'est detecté dans le triangle gauche en phase 1, alors on regarde si un triangle est attaché sur le triangle droit

            'test des triangles à gauche----------------
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Phase 2 keeps the same placed-piece and height guards as phase 1.
                            ' Only the expected offset and the side letter change.
                            If ctrl.Enabled = 0 And triangle45_4.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the anchor is the piece on the right, so its "g" side is
                                ' the one that touches.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()


                                ' The neighbour is expected 30 pixels to the right. With ctrl at
                                ' Left 160, Top 200, a drop at Left 126, Top 204 gives 126 - 130 =
                                ' -4 and 204 - 200 = 4, so it matches and the piece snaps to Left
                                ' 130, Top 200.
                                If (triangle45_4.Top - ctrl.Top <= 10 And triangle45_4.Top - ctrl.Top >= -10) And (triangle45_4.Left - (ctrl.Left - 30) <= 10 And triangle45_4.Left - (ctrl.Left - 30) >= -10) Then 'test si l'enfant est placé au bon endroit par rapport au socle

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d (2) in the first row
                                        ' of the phase-2 form.
                                        chiffre2g = chiffreg
                                        triangle45_4.Top = ctrl.Top
                                        triangle45_4.Left = ctrl.Left - 30

                                        triangle45_4.Enabled = False

                                        trg2 = 1
                                        gauche = 1


                                    Else
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            If trg2 = 1 Then
                'test triangle droit-----------------------------
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = 0 Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    ' In this phase the second test looks for a placed piece
                                    ' exactly 30 pixels to the left. It reads that piece's "d"
                                    ' side, which allows only colours 2 and 4.
                                    If triangle45_4.Left - 30 = ctrl2.Left And triangle45_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g (8) in the second
                                            ' row.
                                            chiffre3d = chiffred

                                            trd2 = 1


                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left

                                            triangle45_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg2 = 1 Then

                'triangle bas---------------------------------------
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = 0 Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()

                                    ' This is the same 53-pixel-above test as in phase 1, and it
                                    ' writes the same field chiffre4b.
                                    If triangle45_4.Top - 53 = ctrl3.Top And triangle45_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1


                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left

                                            triangle45_4.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'remise à zero du triangle bleu----------------------

            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = 0 Then

                                ' The overlap rule is applied again to the phase-2 position. It
                                ' also runs when phase 2 found no anchor, before phase 3 is tried.
                                If triangle45_4.Top = ctrl4.Top And triangle45_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle45_4" Then

                                    triangle45_4.Enabled = 1
                                    triangle45_4.Top = triangle45_1.Top
                                    triangle45_4.Left = triangle45_1.Left
                                    triangle45_4.Enabled = 1


                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next
            '@@@@@@@@@@@@


            If trg2 = 1 Then
                'calcul du triangle gauche
                Dim calc As New calculseul
                ' The phase-2 form gets the same layout as in phase 1, but its pairs come from the
                ' phase-2 fields.
                calc.Show()


                If operation = 1 Then
                    ' The first row pairs the right-hand anchor's "g" number with this piece's "d"
                    ' number.
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        ' The second row pairs the left neighbour's "d" number with this piece's
                        ' "g" number.
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        ' The third row again pairs the neighbour above (chiffre4b) with
                        ' chiffre1h.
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

                ' Rows without contact are crossed out exactly as in phase 1.
                If trd2 = 0 Then

                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"


                    calc.resultat2.Enabled = False
                End If

                If trh2 = 0 Then

                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"


                    calc.resultat3.Enabled = False
                End If


                If trd2 = 0 And trh2 = 0 Then


                    calc.total.Text = "/"

                    calc.total.Enabled = False

                End If


                'affichage choix
                If chiffremultiple = 1 Then

                    ' The multiplier labels follow the same rule as in phase 1, using the phase-2
                    ' flags.
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then

                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

            '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@


            If trg1 = 0 And trg2 = 0 Then    'si rien n'est detecté dans le triangle gauche en phase 1, alors on regarde si un triangle est attaché sur le triangle du bas

                'triangle gauche

                For a = 1 To 61
                    For b = 1 To 5 Step 2

                        triangle = "triangle" + CStr(a) + "_" + CStr(b)

                        For Each ctrl In Panel1.Controls

                            If ctrl.Name = triangle Then

                                ' Phase 3 is reached only if neither a left nor a right anchor was
                                ' found. It looks for a placed piece above the dropped one.
                                If ctrl.Enabled = 0 And triangle45_4.Top < socle1.Top - triangle1_1.Height Then

                                    couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                    couleur_triangle()


                                    ' The anchor is expected 53 pixels higher in the same column,
                                    ' with ±10 pixels of slack. With ctrl at Top 100, Left 60, a
                                    ' drop at Top 158, Left 55 gives 158 - 100 - 53 = 5 and 55 -
                                    ' 60 = -5. It matches and snaps to Top 153, Left 60.
                                    If (triangle45_4.Top - ctrl.Top - 53 <= 10 And triangle45_4.Top - ctrl.Top - 53 >= -10) And (triangle45_4.Left - ctrl.Left <= 10 And triangle45_4.Left - ctrl.Left >= -10) Then 'test si l'enfant est placé au bon endroit par rapport au socle

                                        ' The anchor touches with its "b" side, so only colours 1
                                        ' and 4 are accepted.
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                            chiffrage()
                                            ' chiffre2b is paired with chiffre1h in the first row
                                            ' of the phase-3 form.
                                            chiffre2b = chiffreb
                                            triangle45_4.Top = ctrl.Top + 53
                                            triangle45_4.Left = ctrl.Left

                                            triangle45_4.Enabled = False
                                            trg3 = 1


                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next

                'triangle droite
                If trg3 = 1 Then

                    For c = 1 To 61
                        For d = 1 To 5 Step 2

                            triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                            For Each ctrl2 In Panel1.Controls

                                If ctrl2.Name = triangle2 Then

                                    If ctrl2.Enabled = 0 Then

                                        couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                        couleur_triangle()

                                        ' This test looks for a placed piece exactly 30 pixels to
                                        ' the left and reads its "d" side, allowing colours 2 and
                                        ' 4. Its number goes to chiffre3d.
                                        If triangle45_4.Left - 30 = ctrl2.Left And triangle45_4.Top = ctrl2.Top Then

                                            If couleur = 2 Or couleur = 4 Then

                                                chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                                chiffrage()
                                                chiffre3d = chiffred

                                                trd3 = 1


                                            Else
                                                triangle45_4.Top = triangle45_1.Top
                                                triangle45_4.Left = triangle45_1.Left
                                                triangle45_4.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                If trg3 = 1 Then
                    'triangle gauche
                    For f = 1 To 61
                        For g = 1 To 5 Step 2

                            triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                            For Each ctrl3 In Panel1.Controls

                                If ctrl3.Name = triangle3 Then

                                    If ctrl3.Enabled = 0 Then

                                        couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                        couleur_triangle()

                                        ' This test looks for a placed piece exactly 30 pixels to
                                        ' the right and reads its "g" side, allowing colours 1 to
                                        ' 4. Its number goes to chiffre4g.
                                        If triangle45_4.Left + 30 = ctrl3.Left And triangle45_4.Top = ctrl3.Top Then

                                            If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                                chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                                chiffrage()
                                                chiffre4g = chiffreg

                                                trh3 = 1


                                            Else
                                                triangle45_4.Top = triangle45_1.Top
                                                triangle45_4.Left = triangle45_1.Left
                                                triangle45_4.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                'remise à zero du triangle bleu----------------------

                For h = 1 To 61
                    For i = 2 To 6 Step 2

                        triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                        For Each ctrl4 In Panel1.Controls

                            If ctrl4.Name = triangle4 Then

                                If ctrl4.Enabled = 0 Then

                                    ' Overlap with a placed piece of the same series undoes the
                                    ' phase-3 snap as well.
                                    If triangle45_4.Top = ctrl4.Top And triangle45_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle45_4" Then

                                        triangle45_4.Enabled = 1
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        triangle45_4.Enabled = 1


                                        Exit Sub
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
                '@@@@@@@@@@@@@@@@@@@@@


                If trg3 = 1 Then

                    ' The phase-3 form is built only when the upper anchor was accepted.
                    Dim calc As New calculseul
                    calc.Show()


                    If operation = 1 Then
                        ' The first row pairs the upper anchor's "b" number with chiffre1h, using
                        ' the same operation rules.
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                        calc.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calc.chiffre1.Text = chiffre2b
                            calc.chiffre2.Text = chiffre1h
                        Else
                            calc.chiffre1.Text = chiffre1h
                            calc.chiffre2.Text = chiffre2b
                        End If
                        calc.signe1.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc.chiffre1.Text = chiffre2b
                            calc.chiffre2.Text = chiffre1h
                        Else
                            calc.chiffre1.Text = chiffre1h
                            calc.chiffre2.Text = chiffre2b
                        End If
                        calc.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2b > chiffre1h Then
                            calc.chiffre1.Text = chiffre2b
                            calc.chiffre2.Text = chiffre1h
                        Else
                            calc.chiffre1.Text = chiffre1h
                            calc.chiffre2.Text = chiffre2b
                        End If
                        calc.signe1.Text = ":"
                    End If

                    'partie pour le triangle 2-----------

                    If trd3 = 1 Then

                        If operation = 1 Then
                            ' The second row pairs the left neighbour's "d" number with chiffre1g.
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                            calc.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calc.chiffre3.Text = chiffre3d
                                calc.chiffre4.Text = chiffre1g
                            Else
                                calc.chiffre3.Text = chiffre1g
                                calc.chiffre4.Text = chiffre3d
                            End If
                            calc.signe2.Text = "-"
                        ElseIf operation = 3 Then

                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                calc.chiffre3.Text = chiffre3d
                                calc.chiffre4.Text = chiffre1g
                            Else
                                calc.chiffre3.Text = chiffre1g
                                calc.chiffre4.Text = chiffre3d
                            End If
                            calc.signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calc.chiffre3.Text = chiffre3d
                                calc.chiffre4.Text = chiffre1g
                            Else
                                calc.chiffre3.Text = chiffre1g
                                calc.chiffre4.Text = chiffre3d
                            End If
                            calc.signe2.Text = ":"
                        End If

                    End If

                    '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

                    If trh3 = 1 Then

                        If operation = 1 Then
                            ' In phase 3 the third row pairs the right neighbour's "g" number with
                            ' chiffre1d, not the neighbour above as in the earlier phases.
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                            calc.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calc.chiffre5.Text = chiffre4g
                                calc.chiffre6.Text = chiffre1d
                            Else
                                calc.chiffre5.Text = chiffre1d
                                calc.chiffre6.Text = chiffre4g
                            End If
                            calc.signe3.Text = "-"
                        ElseIf operation = 3 Then

                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                calc.chiffre5.Text = chiffre4g
                                calc.chiffre6.Text = chiffre1d
                            Else
                                calc.chiffre5.Text = chiffre1d
                                calc.chiffre6.Text = chiffre4g
                            End If
                            calc.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4g > chiffre1d Then
                                calc.chiffre5.Text = chiffre4g
                                calc.chiffre6.Text = chiffre1d
                            Else
                                calc.chiffre5.Text = chiffre1d
                                calc.chiffre6.Text = chiffre4g
                            End If
                            calc.signe3.Text = ":"
                        End If
                    End If

                    '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

                    If trd3 = 0 Then

                        ' The missing-contact rows and the total are disabled under the same
                        ' rules, using the phase-3 flags.
                        calc.chiffre3.Text = "/"
                        calc.chiffre4.Text = "/"
                        calc.resultat2.Text = "/"


                        calc.resultat2.Enabled = False
                    End If

                    If trh3 = 0 Then

                        calc.chiffre5.Text = "/"
                        calc.chiffre6.Text = "/"
                        calc.resultat3.Text = "/"


                        calc.resultat3.Enabled = False
                    End If

                    If trd3 = 0 And trh3 = 0 Then


                        calc.total.Text = "/"

                        calc.total.Enabled = False
                    End If

                    If chiffremultiple = 1 Then

                        ' The labels are filled just as in the other phases, keyed on trd3 and
                        ' trh3.
                        calc.m1.Text = nombrechiffre & " x"
                        calc.m2.Text = nombrechiffre & " x"

                        If trd3 = 1 Then

                            calc.m3.Text = nombrechiffre & " x"
                            calc.m4.Text = nombrechiffre & " x"

                        End If
                        If trh3 = 1 Then

                            calc.m5.Text = nombrechiffre & " x"
                            calc.m6.Text = nombrechiffre & " x"

                        End If
                    End If
                End If

            End If
        End If
        '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@


        'si rien n'est détecté lors des 3 tests, alors on ne calcule pas et on revient à la cachette

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' No anchor was found in any phase, so the piece is only moved to the hiding spot. Its
            ' Enabled state is not changed here.
            triangle45_4.Top = triangle45_1.Top
            triangle45_4.Left = triangle45_1.Left

        End If
        '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

        'compteur d'erreur

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' The counter goes up once per drop that snapped, however many sides matched. For
            ' example, 4 becomes 5 and that number is shown in compteur. Drops that were rejected
            ' or undone have already left the handler and never reach this point.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If
        '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@


    End Sub
End Class
