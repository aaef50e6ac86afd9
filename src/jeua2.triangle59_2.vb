' Handles the release of the draggable piece triangle59_2 on Panel1. A right release swaps it for
' triangle59_3; any other release tries to attach it to a piece already on the board. Three anchor
' patterns are tried in a fixed order: right of a placed piece, then left of one, then below one.
' Each pattern snaps within 10 pixels, checks the anchor's code through couleur_triangle and reads
' its number through chiffrage. It then looks for exactly aligned neighbours and rejects the drop
' if a placed even-suffixed piece already sits at the same spot. A good drop opens a calculseul
' form with one to three operand rows and increments compteurtriangle; a rejected one sends the
' piece back to triangle59_1's position.
Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports System.Math
Imports System.GC
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the piece. Buttons other than 1 and 2 skip the _mouseDown
    ''' reset but still go through all the placement checks. Apart from the right-button swap, the
    ''' handler ends in one of three ways. A rejection sends the piece back to triangle59_1's
    ''' position and exits early. A successful anchoring opens a calculseul form and bumps the
    ''' counter. If no anchor is found, the piece also goes back to triangle59_1.
    ''' </summary>
    Private Sub triangle59_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_2.MouseUpEvent

        ' Button 2 swaps this piece for triangle59_3. The handler leaves here, so the placement
        ' checks below do not run after a right release.
        If e.button = 2 Then
            triangle59_2.Visible = False
            triangle59_3.Visible = True
            ' BringToFront puts the replacement piece on top of the z-order, so overlapping
            ' controls in the panel do not hide it.
            triangle59_3.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then

            ' Only a left release clears _mouseDown, so drag state ends on that button alone.
            _mouseDown = False

        End If

        ' All nine flags restart at 0 on every release. trg1, trg2 and trg3 record which anchor
        ' pattern succeeded. The trd and trh flags record whether that pattern's second and third
        ' neighbours were found. Later blocks branch on these flags, so stale values from an
        ' earlier drop would build rows for neighbours that are not there.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These three values are fixed on every release and serve as the second operand of each
        ' row. chiffre1g is paired with a d-coded neighbour, chiffre1d with a g-coded one and
        ' chiffre1h with a b-coded one.
        chiffre1g = 9 'pour debug.
        chiffre1d = 3 'pour debug.
        chiffre1h = 1 'pour debug.

        ' First pattern: find a placed piece with the dragged piece just to its right. The loops
        ' build the names triangle1_1 through triangle61_5 with odd suffixes 1, 3 and 5 only, so
        ' the dragged piece, with suffix 2, never matches itself here. Each of the 183 names is
        ' compared against every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as anchors, and only while the piece's Top
                        ' is above socle1.Top minus triangle1_1.Height. Example: with socle1.Top =
                        ' 600 and a height of 50, a drop at Top 550 or lower never anchors.
                        If ctrl.Enabled = False And (triangle59_2.Top < (socle1.Top - triangle1_1.Height)) Then

                            ' Mid(triangle, 9, 12) takes everything after the eight letters of
                            ' "triangle", so triangle12_3 gives couleur1 = coul12_3d. couleur1
                            ' must be set before couleur_triangle() is called, because couleur is
                            ' tested right after the call.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' Both offsets must lie within 10 pixels, inclusive. Example: an
                            ' anchor at Left 100, Top 200 and a piece at Left 135, Top 195 give
                            ' 135 - 130 = 5 and 195 - 200 = -5. The piece matches and moves to
                            ' Left 130, Top 200.
                            If ((triangle59_2.Top - ctrl.Top <= 10) And (triangle59_2.Top - ctrl.Top >= -10)) And (((triangle59_2.Left) - (ctrl.Left + 30) <= 10) And ((triangle59_2.Left) - (ctrl.Left + 30) >= -10)) Then

                                ' Only couleur 2 or 4 accepts a piece on this side. Any other
                                ' value rejects the whole drop at once instead of trying later
                                ' controls.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffre gets the same coul name as couleur1, and chiffred is
                                    ' read right after chiffrage(). This captures the anchor's
                                    ' number before a later call overwrites the shared field.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()

                                    chiffre2d = chiffred

                                    triangle59_2.Top = ctrl.Top
                                    triangle59_2.Left = ctrl.Left + 30
                                    ' Disabling the snapped piece makes it count as placed in
                                    ' later scans. The exact-equality neighbour checks below rely
                                    ' on these snapped coordinates.
                                    triangle59_2.Enabled = False

                                    ' The scan keeps going after a match, so any later anchor in
                                    ' loop order is still tested against the snapped position.
                                    ' Such an anchor can overwrite chiffre2d or reject the drop.
                                    trg1 = 1

                                Else

                                    ' A rejected anchor returns the piece to triangle59_1's
                                    ' position and ends the handler. No later pattern is tried,
                                    ' and the counter stays unchanged.
                                    triangle59_2.Top = triangle59_1.Top
                                    triangle59_2.Left = triangle59_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Second neighbour for the first pattern: a placed piece exactly 30 pixels right of the
        ' snapped piece, at the same Top. Example: a piece at Left 130, Top 200 matches only a
        ' control at Left 160, Top 200. Exact equality works only because the piece was snapped
        ' first.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' This side reads the neighbour's g code, and only couleur 3 or 4
                                ' accepts it.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                If ((triangle59_2.Left + 30) = ctrl2.Left) And (triangle59_2.Top = ctrl2.Top) Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()

                                        ' chiffre3g becomes the first operand of the second
                                        ' calculation row.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' This rejection must also re-enable the piece, because
                                        ' the snap above disabled it. Otherwise it would stay
                                        ' marked as placed at triangle59_1's position.
                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        triangle59_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next

        End If

        ' Third neighbour: a placed piece exactly 53 pixels above the snapped piece, in the same
        ' column. Example: a piece at Top 200, Left 130 matches only a control at Top 147, Left
        ' 130.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                ' The piece above is read through its b code.
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()

                                If ((triangle59_2.Top - 53) = ctrl3.Top) And (triangle59_2.Left = ctrl3.Left) Then

                                    ' Any couleur from 1 to 4 accepts here; a value outside that
                                    ' range rejects the drop and re-enables the piece.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()

                                        ' chiffre4b becomes the first operand of the third
                                        ' calculation row.
                                        chiffre4b = chiffreb

                                        trh1 = 1



                                    Else

                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        triangle59_2.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next

        End If

        ' Overlap check: the even-suffixed names triangle1_2 through triangle61_6 are scanned. Any
        ' placed one at exactly the piece's Top and Left rejects the drop. The name test skips the
        ' piece itself, which is disabled and sits at its own position after snapping. This check
        ' runs even when no anchor was found.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)


                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If (triangle59_2.Top = ctrl4.Top And triangle59_2.Left = ctrl4.Left) And ctrl4.Name <> "triangle59_2" Then

                                ' The piece is re-enabled and returned to triangle59_1's position.
                                ' Exit Sub then skips the calculation form and the counter.
                                triangle59_2.Enabled = True
                                triangle59_2.Top = triangle59_1.Top
                                triangle59_2.Left = triangle59_1.Left
                                triangle59_2.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next
            Next
        Next

        ' The calculation form is built only after all three scans and the overlap check have
        ' passed. An early rejection therefore never leaves a half-filled form open.
        If trg1 = 1 Then

            Dim Calcul = New calculseul

            ' Show() runs before the labels are filled, so the form is already visible while its
            ' texts are set.
            Calcul.Show()

            ' operation picks the operator for every row. 1 keeps a fixed order, 2 and 4 put the
            ' larger value first, and 3 orders the pair at random. Values outside 1 to 4 leave
            ' chiffre1, chiffre2 and signe1 untouched.
            If operation = 1 Then
                Calcul.chiffre1.Text = chiffre2d
                Calcul.chiffre2.Text = chiffre1g
                Calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d = 5 and chiffre1g = 9 fail this test, so the row reads 9 - 5.
                If chiffre2d > chiffre1g Then
                    Calcul.chiffre1.Text = chiffre2d
                    Calcul.chiffre2.Text = chiffre1g
                Else
                    Calcul.chiffre1.Text = chiffre1g
                    Calcul.chiffre2.Text = chiffre2d
                End If
                Calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2, each about
                ' half the time. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    Calcul.chiffre1.Text = chiffre2d
                    Calcul.chiffre2.Text = chiffre1g
                Else
                    Calcul.chiffre1.Text = chiffre1g
                    Calcul.chiffre2.Text = chiffre2d
                End If

                Calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, like subtraction. Example: 3 and 9
                ' become 9 : 3.
                If chiffre2d > chiffre1g Then
                    Calcul.chiffre1.Text = chiffre2d
                    Calcul.chiffre2.Text = chiffre1g
                Else
                    Calcul.chiffre1.Text = chiffre1g
                    Calcul.chiffre2.Text = chiffre2d
                End If

                Calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when the opposite-side neighbour was found. It pairs
            ' chiffre3g with chiffre1d under the same operator rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    Calcul.chiffre3.Text = chiffre3g
                    Calcul.chiffre4.Text = chiffre1d
                    Calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        Calcul.chiffre3.Text = chiffre3g
                        Calcul.chiffre4.Text = chiffre1d
                    Else
                        Calcul.chiffre3.Text = chiffre1d
                        Calcul.chiffre4.Text = chiffre3g
                    End If
                    Calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Calcul.chiffre3.Text = chiffre3g
                        Calcul.chiffre4.Text = chiffre1d
                    Else
                        Calcul.chiffre3.Text = chiffre1d
                        Calcul.chiffre4.Text = chiffre3g
                    End If
                    Calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Calcul.chiffre3.Text = chiffre3g
                        Calcul.chiffre4.Text = chiffre1d
                    Else
                        Calcul.chiffre3.Text = chiffre1d
                        Calcul.chiffre4.Text = chiffre3g
                    End If
                    Calcul.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when the neighbour above was found. It pairs chiffre4b
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    Calcul.chiffre5.Text = chiffre4b
                    Calcul.chiffre6.Text = chiffre1h
                    Calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        Calcul.chiffre5.Text = chiffre4b
                        Calcul.chiffre6.Text = chiffre1h
                    Else
                        Calcul.chiffre5.Text = chiffre1h
                        Calcul.chiffre6.Text = chiffre4b
                    End If
                    Calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Calcul.chiffre5.Text = chiffre4b
                        Calcul.chiffre6.Text = chiffre1h
                    Else
                        Calcul.chiffre5.Text = chiffre1h
                        Calcul.chiffre6.Text = chiffre4b
                    End If
                    Calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        Calcul.chiffre5.Text = chiffre4b
                        Calcul.chiffre6.Text = chiffre1h
                    Else
                        Calcul.chiffre5.Text = chiffre1h
                        Calcul.chiffre6.Text = chiffre4b
                    End If
                    Calcul.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows slashes in both operands and in its result box, and
            ' that box is disabled.
            If trd1 = 0 Then
                Calcul.chiffre3.Text = "/"
                Calcul.chiffre4.Text = "/"
                Calcul.resultat2.Text = "/"
                Calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                Calcul.chiffre5.Text = "/"
                Calcul.chiffre6.Text = "/"
                Calcul.resultat3.Text = "/"
                Calcul.resultat3.Enabled = False
            End If


            ' When only the first row exists, total is also set to a slash and disabled.
            If trd1 = 0 And trh1 = 0 Then
                Calcul.total.Text = "/"
                Calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's two m labels get nombrechiffre followed
            ' by " x". Rows filled with slashes keep their m labels unchanged here.
            If chiffremultiple = 1 Then
                Calcul.m1.Text = nombrechiffre & " x"
                Calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    Calcul.m3.Text = nombrechiffre & " x"
                    Calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    Calcul.m5.Text = nombrechiffre & " x"
                    Calcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Second pattern, tried only when the first found no anchor: the piece sits just left of a
        ' placed piece, read through the anchor's g code. Example: an anchor at Left 100 and a
        ' piece at Left 75 give 75 - 70 = 5, so the piece snaps to Left 70.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And (triangle59_2.Top < (socle1.Top - triangle1_1.Height)) Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                If ((triangle59_2.Top - ctrl.Top <= 10) And (triangle59_2.Top - ctrl.Top >= -10)) And (((triangle59_2.Left) - (ctrl.Left - 30) <= 10) And ((triangle59_2.Left) - (ctrl.Left - 30) >= -10)) Then
                                    ' Only couleur 3 or 4 accepts a piece on this side of the
                                    ' anchor.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()

                                        ' chiffre2g holds the anchor's number and becomes the
                                        ' first operand of the first row for this pattern.
                                        chiffre2g = chiffreg

                                        triangle59_2.Top = ctrl.Top
                                        triangle59_2.Left = ctrl.Left - 30
                                        triangle59_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this pattern, and this handler
                                        ' never resets it.
                                        gauche = 1

                                    Else

                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Opposite neighbour for the second pattern: a placed piece exactly 30 pixels further
            ' left, at the same Top. It is read through its d code, and couleur 2 or 4 accepts it.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If ((triangle59_2.Left - 30) = ctrl2.Left) And (triangle59_2.Top = ctrl2.Top) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            ' The piece was disabled by the snap, so this
                                            ' rejection re-enables it as it moves back.
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next

                    Next
                Next

            End If

            ' The above-neighbour check matches the first pattern's and stores into the same
            ' chiffre4b field.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()

                                    If ((triangle59_2.Top - 53) = ctrl3.Top) And (triangle59_2.Left = ctrl3.Left) Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb


                                            trh2 = 1

                                        Else
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If

            ' The overlap rejection repeats here, now at the position this pattern snapped to.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If (triangle59_2.Top = ctrl4.Top And triangle59_2.Left = ctrl4.Left) And ctrl4.Name <> "triangle59_2" Then

                                    triangle59_2.Enabled = True
                                    triangle59_2.Top = triangle59_1.Top
                                    triangle59_2.Left = triangle59_1.Left
                                    triangle59_2.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' Rows for this pattern pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h. The operator rules are the same as in the first pattern.
            If trg2 = 1 Then

                Dim Calcul = New calculseul

                Calcul.Show()

                If operation = 1 Then
                    Calcul.chiffre1.Text = chiffre2g
                    Calcul.chiffre2.Text = chiffre1d
                    Calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 7 and chiffre1d = 3 pass this test, so the row reads 7
                    ' - 3.
                    If chiffre2g > chiffre1d Then
                        Calcul.chiffre1.Text = chiffre2g
                        Calcul.chiffre2.Text = chiffre1d
                    Else
                        Calcul.chiffre1.Text = chiffre1d
                        Calcul.chiffre2.Text = chiffre2g
                    End If
                    Calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Calcul.chiffre1.Text = chiffre2g
                        Calcul.chiffre2.Text = chiffre1d
                    Else
                        Calcul.chiffre1.Text = chiffre1d
                        Calcul.chiffre2.Text = chiffre2g
                    End If
                    Calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Calcul.chiffre1.Text = chiffre2g
                        Calcul.chiffre2.Text = chiffre1d
                    Else
                        Calcul.chiffre1.Text = chiffre1d
                        Calcul.chiffre2.Text = chiffre2g
                    End If
                    Calcul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        Calcul.chiffre3.Text = chiffre3d
                        Calcul.chiffre4.Text = chiffre1g
                        Calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Calcul.chiffre3.Text = chiffre3d
                            Calcul.chiffre4.Text = chiffre1g
                        Else
                            Calcul.chiffre3.Text = chiffre1g
                            Calcul.chiffre4.Text = chiffre3d
                        End If
                        Calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Calcul.chiffre3.Text = chiffre3d
                            Calcul.chiffre4.Text = chiffre1g
                        Else
                            Calcul.chiffre3.Text = chiffre1g
                            Calcul.chiffre4.Text = chiffre3d
                        End If

                        Calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Calcul.chiffre3.Text = chiffre3d
                            Calcul.chiffre4.Text = chiffre1g
                        Else
                            Calcul.chiffre3.Text = chiffre1g
                            Calcul.chiffre4.Text = chiffre3d
                        End If

                        Calcul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        Calcul.chiffre5.Text = chiffre4b
                        Calcul.chiffre6.Text = chiffre1h
                        Calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            Calcul.chiffre5.Text = chiffre4b
                            Calcul.chiffre6.Text = chiffre1h
                        Else
                            Calcul.chiffre5.Text = chiffre1h
                            Calcul.chiffre6.Text = chiffre4b
                        End If
                        Calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Calcul.chiffre5.Text = chiffre4b
                            Calcul.chiffre6.Text = chiffre1h
                        Else
                            Calcul.chiffre5.Text = chiffre1h
                            Calcul.chiffre6.Text = chiffre4b
                        End If
                        Calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            Calcul.chiffre5.Text = chiffre4b
                            Calcul.chiffre6.Text = chiffre1h
                        Else
                            Calcul.chiffre5.Text = chiffre1h
                            Calcul.chiffre6.Text = chiffre4b
                        End If
                        Calcul.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    Calcul.chiffre3.Text = "/"
                    Calcul.chiffre4.Text = "/"
                    Calcul.resultat2.Text = "/"
                    Calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    Calcul.chiffre5.Text = "/"
                    Calcul.chiffre6.Text = "/"
                    Calcul.resultat3.Text = "/"
                    Calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    Calcul.total.Text = "/"
                    Calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    Calcul.m1.Text = nombrechiffre & " x"
                    Calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        Calcul.m3.Text = nombrechiffre & " x"
                        Calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        Calcul.m5.Text = nombrechiffre & " x"
                        Calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Third pattern, tried only when neither side pattern anchored: the piece sits 53 pixels
        ' below a placed piece in the same column, within 10 pixels each way.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And (triangle59_2.Top < (socle1.Top - triangle1_1.Height)) Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()

                                ' Example: an anchor at Top 100, Left 40 and a piece at Top 158,
                                ' Left 45 give 158 - 100 - 53 = 5 and 45 - 40 = 5. The piece snaps
                                ' to Top 153, Left 40.
                                If ((triangle59_2.Top - ctrl.Top - 53 <= 10) And (triangle59_2.Top - ctrl.Top - 53 >= -10)) And (((triangle59_2.Left) - (ctrl.Left) <= 10) And ((triangle59_2.Left) - (ctrl.Left) >= -10)) Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre2b becomes the first operand of the first row for
                                        ' this pattern.
                                        chiffre2b = chiffreb

                                        triangle59_2.Top = ctrl.Top + 53
                                        triangle59_2.Left = ctrl.Left
                                        triangle59_2.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If

                    Next

                Next

            Next

            ' For the vertical pattern, the other neighbours are looked for sideways. The first is
            ' exactly 30 pixels left, read through its d code.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If ((triangle59_2.Left - 30) = ctrl2.Left) And (triangle59_2.Top = ctrl2.Top) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If
            ' The right-hand neighbour, exactly 30 pixels right and read through its g code, is
            ' stored as chiffre4g. It is flagged with trh3, so it fills the third row.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If ((triangle59_2.Left + 30) = ctrl3.Left) And (triangle59_2.Top = ctrl3.Top) Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else

                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If

            ' The same overlap rejection runs a third time, at the vertically snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If (triangle59_2.Top = ctrl4.Top) And (triangle59_2.Left = ctrl4.Left) And (ctrl4.Name <> "triangle59_2") Then

                                    triangle59_2.Enabled = True
                                    triangle59_2.Top = triangle59_1.Top
                                    triangle59_2.Left = triangle59_1.Left
                                    triangle59_2.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Rows here pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then

                Dim Calcul = New calculseul

                Calcul.Show()

                If operation = 1 Then
                    Calcul.chiffre1.Text = chiffre2b
                    Calcul.chiffre2.Text = chiffre1h
                    Calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        Calcul.chiffre1.Text = chiffre2b
                        Calcul.chiffre2.Text = chiffre1h
                    Else
                        Calcul.chiffre1.Text = chiffre1h
                        Calcul.chiffre2.Text = chiffre2b
                    End If
                    Calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Calcul.chiffre1.Text = chiffre2b
                        Calcul.chiffre2.Text = chiffre1h
                    Else
                        Calcul.chiffre1.Text = chiffre1h
                        Calcul.chiffre2.Text = chiffre2b
                    End If
                    Calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        Calcul.chiffre1.Text = chiffre2b
                        Calcul.chiffre2.Text = chiffre1h
                    Else
                        Calcul.chiffre1.Text = chiffre1h
                        Calcul.chiffre2.Text = chiffre2b
                    End If
                    Calcul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        Calcul.chiffre3.Text = chiffre3d
                        Calcul.chiffre4.Text = chiffre1g
                        Calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Calcul.chiffre3.Text = chiffre3d
                            Calcul.chiffre4.Text = chiffre1g
                        Else
                            Calcul.chiffre3.Text = chiffre1g
                            Calcul.chiffre4.Text = chiffre3d
                        End If
                        Calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Calcul.chiffre3.Text = chiffre3d
                            Calcul.chiffre4.Text = chiffre1g
                        Else
                            Calcul.chiffre3.Text = chiffre1g
                            Calcul.chiffre4.Text = chiffre3d
                        End If

                        Calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Calcul.chiffre3.Text = chiffre3d
                            Calcul.chiffre4.Text = chiffre1g
                        Else
                            Calcul.chiffre3.Text = chiffre1g
                            Calcul.chiffre4.Text = chiffre3d
                        End If

                        Calcul.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        Calcul.chiffre5.Text = chiffre4g
                        Calcul.chiffre6.Text = chiffre1d
                        Calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Example: chiffre4g = 2 and chiffre1d = 3 fail this test, so a
                        ' subtraction row reads 3 - 2.
                        If chiffre4g > chiffre1d Then
                            Calcul.chiffre5.Text = chiffre4g
                            Calcul.chiffre6.Text = chiffre1d
                        Else
                            Calcul.chiffre5.Text = chiffre1d
                            Calcul.chiffre6.Text = chiffre4g
                        End If
                        Calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Calcul.chiffre5.Text = chiffre4g
                            Calcul.chiffre6.Text = chiffre1d
                        Else
                            Calcul.chiffre5.Text = chiffre1d
                            Calcul.chiffre6.Text = chiffre4g
                        End If
                        Calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            Calcul.chiffre5.Text = chiffre4g
                            Calcul.chiffre6.Text = chiffre1d
                        Else
                            Calcul.chiffre5.Text = chiffre1d
                            Calcul.chiffre6.Text = chiffre4g
                        End If
                        Calcul.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    Calcul.chiffre3.Text = "/"
                    Calcul.chiffre4.Text = "/"
                    Calcul.resultat2.Text = "/"
                    Calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    Calcul.chiffre5.Text = "/"
                    Calcul.chiffre6.Text = "/"
                    Calcul.resultat3.Text = "/"
                    Calcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    Calcul.total.Text = "/"
                    Calcul.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    Calcul.m1.Text = nombrechiffre & " x"
                    Calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        Calcul.m3.Text = nombrechiffre & " x"
                        Calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        Calcul.m5.Text = nombrechiffre & " x"
                        Calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' When none of the three patterns anchored, the piece returns to triangle59_1's position.
        ' No snap happened on this path, so Enabled is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_2.Top = triangle59_1.Top
            triangle59_2.Left = triangle59_1.Left
        End If

        ' At most one of trg1, trg2 and trg3 can be 1, because each later pattern runs only when
        ' the earlier flags are 0. compteurtriangle therefore rises by exactly one per successful
        ' drop, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
