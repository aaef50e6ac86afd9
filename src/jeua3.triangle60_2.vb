' Handles the release of the draggable triangle piece triangle60_2 on Panel1. It looks among the
' placed (disabled) triangle controls for a neighbour to anchor to, snaps the piece onto it, and
' checks the couleur codes of the touching neighbours before accepting the placement. Three
' anchors are tried in order, each only if the previous one found nothing: a neighbour on the
' left, then one on the right, then one 53 pixels above; once an anchor is found, its branch tests
' the other two sides at exact offsets. The numbers of the touching neighbours, read through
' chiffrage, are paired with this piece's own numbers in a new calculseul form, with the sign
' chosen by operation. Loop counters, names, couleur and chiffre values are form-level fields, so
' couleur1 is set just before each couleur_triangle call and chiffre just before each chiffrage
' call.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the piece, whatever the button. Only the right-button case
    ''' ends early; for any other button the whole placement check below runs once per release.
    ''' </summary>
    Private Sub triangle60_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_2.MouseUpEvent

        ' One calculseul form per anchor branch. At most one of the three is created per release,
        ' because branch 2 needs trg1 at 0 and branch 3 needs both trg1 and trg2 at 0.
        Dim s As calculseul
        Dim s2 As calculseul
        Dim s3 As calculseul

        ' Right click swaps this piece for triangle60_3. The handler leaves here, so the placement
        ' checks below do not run after a right click.
        If e.button = 2 Then
            triangle60_2.Visible = 0
            triangle60_3.Visible = 1
            triangle60_3.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; a release of a button other than 1 or 2 reaches
        ' the checks with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = 0
        End If

        ' Every release starts with all nine flags at 0. trg1, trg2 and trg3 mark that the anchor
        ' of branch 1, 2 or 3 was found, and the trd and trh flags mark the two extra neighbours
        ' of that same branch. The form rows and the final counter test read only these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own numbers, fixed for triangle60_2. As the form rows below show, chiffre1g
        ' is paired with a left neighbour's number, chiffre1d with a right neighbour's and
        ' chiffre1h with the number of the neighbour above.
        chiffre1g = 5
        chiffre1d = 7
        chiffre1h = 2


        'test sur le triangle du dessus gauche, la position de triangle60_2=position triangle gauche + 30 pixels?
        a = 1
        ' Branch 1 anchor: a placed neighbour whose left edge lies 30 pixels left of the piece.
        ' Names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 are built, 61 × 3 = 183
        ' names in all. Each name is compared against every control in Panel1, so a name with no
        ' control simply matches nothing.
        Do
            b = 1
            Do
                triangle = "triangle" & a & "_" & b
                ' A full pass over Panel1.Controls for each name, so the cost grows with the
                ' number of names times the number of controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The piece must also sit
                        ' higher than one triangle height above socle1's top: with socle1.Top at
                        ' 500 and triangle1_1.Height at 50, a Top of 449 passes and 450 fails.
                        If ctrl.Enabled = 0 And triangle60_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_3 gives coul12_3d. Throughout this handler,
                            ' suffix d is used for a neighbour on the left, g for one on the right
                            ' and b for one above.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called for every disabled candidate before the
                            ' position test, and couleur is only read after this call. A near
                            ' candidate is therefore judged by the couleur that follows its own
                            ' couleur1.
                            Call couleur_triangle()

                            ' The tolerance is 10 pixels on each axis around the target spot
                            ' (ctrl.Left + 30, ctrl.Top). With ctrl at (100, 200), a piece at Left
                            ' 137, Top 195 gives differences 7 and −5 and is accepted, while Left
                            ' 141 gives 11 and is not.
                            If triangle60_2.Top - ctrl.Top <= 10 And triangle60_2.Top - ctrl.Top >= -10 And triangle60_2.Left - (ctrl.Left + 30) <= 10 And triangle60_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' For a left neighbour only couleur 2 or 4 is accepted. Any other
                                ' value at a near candidate sends the piece back and leaves the
                                ' handler, so the right-hand and above anchors of branches 2 and 3
                                ' are never tried for that drop.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set just before chiffrage and chiffred is read
                                    ' right after it; chiffre2d keeps the left neighbour's number
                                    ' for row 1 of the form.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping exactly onto the target removes the offset of up to
                                    ' 10 pixels, and the exact-offset tests of the next scans
                                    ' compare against this snapped position.
                                    triangle60_2.Top = ctrl.Top
                                    triangle60_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same test
                                    ' every scan here applies to the other triangles.
                                    triangle60_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejection puts the piece at triangle60_1's position and
                                    ' ends the handler, so no form is opened and compteurtriangle
                                    ' is not incremented.
                                    triangle60_2.Top = triangle60_1.Top
                                    triangle60_2.Left = triangle60_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next

                ' Do ... Loop Until tests after the body, so b takes 1, 3 and 5 and a takes 1 to
                ' 61. The scan does not stop at a match; later names are still tested, against the
                ' snapped position.
                b = b + 2
            Loop Until b > 5
            a = a + 1

        Loop Until a > 61

        ''''''''' triangle du dessus gauche checké ''''''''''''


        If trg1 = 1 Then

            'test sur le triangle du dessus droite, la position de triangle60_2=position triangle droit - 30 pixels et triangle top = triangle top?

            c = 1
            ' Right neighbour, tested only after an anchor was found. Here the offset must be
            ' exact, with no tolerance, since the piece now sits on a snapped position; the same
            ' 183 odd-suffix names are scanned again.
            Do
                d = 1
                Do
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' With the piece snapped at Left 130, Top 200, only a placed
                                ' control at Left 160, Top 200 qualifies.
                                If triangle60_2.Left + 30 = ctrl2.Left And triangle60_2.Top = ctrl2.Top Then
                                    ' A right neighbour is read with suffix g and must have
                                    ' couleur 3 or 4. Otherwise the piece is sent back and
                                    ' re-enabled so it can be picked up again, and the handler
                                    ' ends without a form.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        triangle60_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next

                    d = d + 2
                Loop Until d > 5
                c = c + 1

            Loop Until c > 61
        End If
        ''''''''' triangle du dessus droite

        'test sur le triangle du dessous, la position de triangle60_2=position triangle dessous (triangle60_2 top+53 =triangle top) et triangle top = triangle top?
        If trg1 = 1 Then
            ' Neighbour above, for branch 1. The test needs ctrl3.Top to be exactly 53 pixels less
            ' than the piece's Top, at the same Left.
            f = 1
            Do
                g = 1
                Do
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' With the piece at Left 130, Top 200, only a placed control at
                                ' Left 130, Top 147 matches.
                                If triangle60_2.Top - 53 = ctrl3.Top And triangle60_2.Left = ctrl3.Left Then
                                    ' Every couleur from 1 to 4 is accepted for this side; any
                                    ' other value rejects the drop as in the earlier scans. A
                                    ' match stores chiffre4b for row 3.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        triangle60_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                    g = g + 2
                Loop Until g > 5
                f = f + 1

            Loop Until f > 61
        End If
        ''''''''' triangle du dessous


        h = 1
        ' Overlap check on the even-suffix names triangle1_2 to triangle61_6, with i taking 2, 4
        ' and 6. It runs even when no anchor was found, and rejects the drop if another placed
        ' even-suffix piece sits at exactly the same Top and Left.
        Do
            i = 2
            Do
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            ' The name test excludes triangle60_2 itself, which falls in this name
                            ' range and, once disabled, matches its own position.
                            If triangle60_2.Top = ctrl4.Top And triangle60_2.Left = ctrl4.Left And ctrl4.Name <> "triangle60_2" Then
                                triangle60_2.Enabled = True
                                triangle60_2.Top = triangle60_1.Top
                                triangle60_2.Left = triangle60_1.Left
                                triangle60_2.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next

                i = i + 2
            Loop Until i > 6
            h = h + 1

        Loop Until h > 61




        ' The form for branch 1 is built only after the three scans and the overlap check have all
        ' passed without an early exit.
        If trg1 = 1 Then

            ' The form is shown first and filled afterwards, so its fields are set on the instance
            ' already on screen.
            s = New calculseul
            s.Show()
            ' operation 1 writes +, 2 writes -, 3 writes x and 4 writes :. Any other value leaves
            ' row 1 without numbers or sign.
            If operation = 1 Then
                s.chiffre1.Text = chiffre2d
                s.chiffre2.Text = chiffre1g
                s.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : the larger number is written first, and on a tie the Else puts
                ' chiffre1g first. With chiffre2d at 3 and chiffre1g at 5, row 1 reads 5 - 3.
                If chiffre2d > chiffre1g Then
                    s.chiffre1.Text = chiffre2d
                    s.chiffre2.Text = chiffre1g
                Else
                    s.chiffre1.Text = chiffre1g
                    s.chiffre2.Text = chiffre2d
                End If
                s.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. Rnd 0.37 gives Int(1.74) = 1 and Rnd 0.81 gives Int(2.62) = 2. The result,
                ' kept in mul, picks which number comes first for x.
                Randomize()
                Dim Nombre As Integer
                Nombre = Int((2 * Rnd()) + 1)
                mul = Nombre

                If mul = 1 Then
                    s.chiffre1.Text = chiffre2d
                    s.chiffre2.Text = chiffre1g
                Else
                    s.chiffre1.Text = chiffre1g
                    s.chiffre2.Text = chiffre2d
                End If
                s.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    s.chiffre1.Text = chiffre2d
                    s.chiffre2.Text = chiffre1g
                Else
                    s.chiffre1.Text = chiffre1g
                    s.chiffre2.Text = chiffre2d
                End If
                s.signe1.Text = ":"


            End If


            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d, using the same ordering
            ' rules per operation as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    s.chiffre3.Text = chiffre3g
                    s.chiffre4.Text = chiffre1d
                    s.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        s.chiffre3.Text = chiffre3g
                        s.chiffre4.Text = chiffre1d
                    Else
                        s.chiffre3.Text = chiffre1d
                        s.chiffre4.Text = chiffre3g
                    End If
                    s.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    Dim Nombre As Integer
                    Nombre = Int((2 * Rnd()) + 1)
                    mul = Nombre

                    If mul = 1 Then
                        s.chiffre3.Text = chiffre3g
                        s.chiffre4.Text = chiffre1d
                    Else
                        s.chiffre3.Text = chiffre1d
                        s.chiffre4.Text = chiffre3g
                    End If
                    s.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        s.chiffre3.Text = chiffre3g
                        s.chiffre4.Text = chiffre1d
                    Else
                        s.chiffre3.Text = chiffre1d
                        s.chiffre4.Text = chiffre3g
                    End If
                    s.signe2.Text = ":"

                End If

            End If

            ' Row 3 pairs the number of the neighbour above, chiffre4b, with chiffre1h under the
            ' same rules.
            If trh1 = 1 Then


                If operation = 1 Then
                    s.chiffre5.Text = chiffre4b
                    s.chiffre6.Text = chiffre1h
                    s.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        s.chiffre5.Text = chiffre4b
                        s.chiffre6.Text = chiffre1h
                    Else
                        s.chiffre5.Text = chiffre1h
                        s.chiffre6.Text = chiffre4b
                    End If
                    s.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    Dim Nombre As Integer
                    Nombre = Int((2 * Rnd()) + 1)
                    mul = Nombre

                    If mul = 1 Then
                        s.chiffre5.Text = chiffre4b
                        s.chiffre6.Text = chiffre1h
                    Else
                        s.chiffre5.Text = chiffre1h
                        s.chiffre6.Text = chiffre4b
                    End If
                    s.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        s.chiffre5.Text = chiffre4b
                        s.chiffre6.Text = chiffre1h
                    Else
                        s.chiffre5.Text = chiffre1h
                        s.chiffre6.Text = chiffre4b
                    End If
                    s.signe3.Text = ":"

                End If

            End If




            ' A missing neighbour fills its row with / and disables its result box, so only rows
            ' with a real pair can be answered.
            If trd1 = 0 Then
                s.chiffre3.Text = "/"
                s.chiffre4.Text = "/"
                s.resultat2.Text = "/"
                s.resultat2.Enabled = 0
            End If

            If trh1 = 0 Then
                s.chiffre5.Text = "/"
                s.chiffre6.Text = "/"
                s.resultat3.Text = "/"
                s.resultat3.Enabled = 0
            End If


            ' The total box is disabled only when both extra rows are missing; with one extra row
            ' present it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                s.total.Text = "/"
                s.total.Enabled = 0
            End If


            ' When chiffremultiple is 1, labels m1 and m2 get nombrechiffre followed by x. The
            ' same is done for m3 and m4, or m5 and m6, only when the neighbour for that row
            ' exists.
            If chiffremultiple = 1 Then
                s.m1.Text = nombrechiffre & " x"
                s.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    s.m3.Text = nombrechiffre & " x"
                    s.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    s.m5.Text = nombrechiffre & " x"
                    s.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ''''''''''''''''''''''''''''branche de droite
        '' triangle du dessus droite, la position de triangle60_2=position triangle gauche - 30 pixels? la couleur est égale?
        If trg1 = 0 Then
            ' Branch 2 runs only when branch 1 found no left neighbour. The anchor is now a placed
            ' neighbour 30 pixels to the right, and the steps of branch 1 repeat with the sides
            ' swapped.
            a = 1
            Do
                b = 1
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle60_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Suffix g, as for the right neighbour in branch 1.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The target spot is (ctrl.Left − 30, ctrl.Top). With ctrl at
                                ' (200, 200), a piece at Left 165, Top 206 gives differences −5
                                ' and 6 and snaps to (170, 200).
                                If triangle60_2.Top - ctrl.Top <= 10 And triangle60_2.Top - ctrl.Top >= -10 And triangle60_2.Left - (ctrl.Left - 30) <= 10 And triangle60_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle60_2.Top = ctrl.Top
                                        triangle60_2.Left = ctrl.Left - 30
                                        triangle60_2.Enabled = 0
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                    b = b + 2
                Loop Until b > 5
                a = a + 1
            Loop Until a > 61


            ''''''''' triangle du dessus gauche checké ''''''''''''


            If trg2 = 1 Then
                ' Left neighbour for branch 2, at an exact offset: with the piece at Left 170, a
                ' control must be at Left 140 with the same Top. Its d value becomes chiffre3d for
                ' row 2.
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle60_2.Left - 30 = ctrl2.Left And triangle60_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = 1
                                            Exit Sub
                                        End If

                                    End If


                                End If
                            End If
                        Next

                        d = d + 2
                    Loop Until d > 5
                    c = c + 1

                Loop Until c > 61
            End If

            ''''''''''''''''''''''''

            'test sur le triangle du dessous, la position de triangle60_2=position triangle dessous (triangle60_2 top+53 =triangle top) et triangle top = triangle top?

            If trg2 = 1 Then

                ' Neighbour above for branch 2, with the same exact 53-pixel test as in branch 1.
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle60_2.Top - 53 = ctrl3.Top And triangle60_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            ' chiffre4b is written here or in branch 1, never both
                                            ' in one release, because branch 2 only runs when trg1
                                            ' is 0.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        g = g + 2
                    Loop Until g > 5
                    f = f + 1

                Loop Until f > 61
            End If



            ' Repeat of the overlap check. The first check ran before branch 2 moved the piece, so
            ' this one tests the position branch 2 snapped to.
            h = 1
            Do
                i = 2
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle60_2.Top = ctrl4.Top And triangle60_2.Left = ctrl4.Left And ctrl4.Name <> "triangle60_2" Then
                                    triangle60_2.Enabled = 1
                                    triangle60_2.Top = triangle60_1.Top
                                    triangle60_2.Left = triangle60_1.Left
                                    triangle60_2.Enabled = 1
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                    i = i + 2
                Loop Until i > 6
                h = h + 1

            Loop Until h > 61


            ' Form for branch 2. Row 1 pairs the right neighbour's chiffre2g with chiffre1d, row 2
            ' pairs the left neighbour's chiffre3d with chiffre1g, and row 3 pairs chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then


                s2 = New calculseul
                s2.Show()

                If operation = 1 Then
                    s2.chiffre1.Text = chiffre2g
                    s2.chiffre2.Text = chiffre1d
                    s2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first, as in branch 1: with chiffre2g at 4 and chiffre1d at 7, row 1
                    ' reads 7 - 4.
                    If chiffre2g > chiffre1d Then
                        s2.chiffre1.Text = chiffre2g
                        s2.chiffre2.Text = chiffre1d
                    Else
                        s2.chiffre1.Text = chiffre1d
                        s2.chiffre2.Text = chiffre2g
                    End If
                    s2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    ' The same 1-or-2 draw as in branch 1; mul is overwritten by each row that
                    ' uses x.
                    Randomize()
                    Dim Nombre As Integer
                    Nombre = Int((2 * Rnd()) + 1)
                    mul = Nombre

                    If mul = 1 Then
                        s2.chiffre1.Text = chiffre2g
                        s2.chiffre2.Text = chiffre1d
                    Else
                        s2.chiffre1.Text = chiffre1d
                        s2.chiffre2.Text = chiffre2g
                    End If
                    s2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        s2.chiffre1.Text = chiffre2g
                        s2.chiffre2.Text = chiffre1d
                    Else
                        s2.chiffre1.Text = chiffre1d
                        s2.chiffre2.Text = chiffre2g
                    End If
                    s2.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        s2.chiffre3.Text = chiffre3d
                        s2.chiffre4.Text = chiffre1g
                        s2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            s2.chiffre3.Text = chiffre3d
                            s2.chiffre4.Text = chiffre1g
                        Else
                            s2.chiffre3.Text = chiffre1g
                            s2.chiffre4.Text = chiffre3d
                        End If
                        s2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        Dim Nombre As Integer
                        Nombre = Int((2 * Rnd()) + 1)
                        mul = Nombre

                        If mul = 1 Then
                            s2.chiffre3.Text = chiffre3d
                            s2.chiffre4.Text = chiffre1g
                        Else
                            s2.chiffre3.Text = chiffre1g
                            s2.chiffre4.Text = chiffre3d
                        End If
                        s2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            s2.chiffre3.Text = chiffre3d
                            s2.chiffre4.Text = chiffre1g
                        Else
                            s2.chiffre3.Text = chiffre1g
                            s2.chiffre4.Text = chiffre3d
                        End If
                        s2.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        s2.chiffre5.Text = chiffre4b
                        s2.chiffre6.Text = chiffre1h
                        s2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            s2.chiffre5.Text = chiffre4b
                            s2.chiffre6.Text = chiffre1h
                        Else
                            s2.chiffre5.Text = chiffre1h
                            s2.chiffre6.Text = chiffre4b
                        End If
                        s2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        Dim Nombre As Integer
                        Nombre = Int((2 * Rnd()) + 1)
                        mul = Nombre

                        If mul = 1 Then
                            s2.chiffre5.Text = chiffre4b
                            s2.chiffre6.Text = chiffre1h
                        Else
                            s2.chiffre5.Text = chiffre1h
                            s2.chiffre6.Text = chiffre4b
                        End If
                        s2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            s2.chiffre5.Text = chiffre4b
                            s2.chiffre6.Text = chiffre1h
                        Else
                            s2.chiffre5.Text = chiffre1h
                            s2.chiffre6.Text = chiffre4b
                        End If
                        s2.signe3.Text = ":"

                    End If
                End If


                ' The same / filling and disabling of missing rows, here driven by trd2 and trh2.
                If trd2 = 0 Then
                    s2.chiffre3.Text = "/"
                    s2.chiffre4.Text = "/"
                    s2.resultat2.Text = "/"
                    s2.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then
                    s2.chiffre5.Text = "/"
                    s2.chiffre6.Text = "/"
                    s2.resultat3.Text = "/"
                    s2.resultat3.Enabled = 0
                End If
                If trd2 = 0 And trh2 = 0 Then
                    s2.total.Text = "/"
                    s2.total.Enabled = 0
                End If

                ' Labels are set as in branch 1, and only for rows whose neighbour exists.
                If chiffremultiple = 1 Then
                    s2.m1.Text = nombrechiffre & " x"
                    s2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        s2.m3.Text = nombrechiffre & " x"
                        s2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        s2.m5.Text = nombrechiffre & " x"
                        s2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If


        End If

        ''''branche droite finale triangle du dessous

        If trg1 = 0 And trg2 = 0 Then
            'test sur le triangle du dessous, la position de triangle60_2=position triangle top (triangle60_2 top+53 =triangle top) et triangle top = triangle top?
            a = 1
            ' Branch 3 runs only when neither side anchored: the anchor is a placed neighbour
            ' above. The vertical test subtracts 53 before applying the 10-pixel tolerance.
            Do
                b = 1
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle60_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()

                                ' With ctrl at (100, 147), a piece at Left 104, Top 205 gives 205
                                ' − 147 − 53 = 5 and a Left difference of 4, so it snaps to (100,
                                ' 200).
                                If triangle60_2.Top - ctrl.Top - 53 <= 10 And triangle60_2.Top - ctrl.Top - 53 >= -10 And triangle60_2.Left - ctrl.Left <= 10 And triangle60_2.Left - ctrl.Left >= -10 Then

                                    ' Any couleur from 1 to 4 is accepted for the b side; other
                                    ' values send the piece back and end the handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb

                                        triangle60_2.Top = ctrl.Top + 53
                                        triangle60_2.Left = ctrl.Left
                                        triangle60_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                    b = b + 2
                Loop Until b > 5
                a = a + 1

            Loop Until a > 61
            ''''''''' triangle du dessous


            'test sur le triangle du dessus droite, la position de triangle60_2=position triangle droite et triangle top = triangle top?

            If trg3 = 1 Then

                ' Left neighbour for branch 3, at an exact 30-pixel offset; its d value becomes
                ' chiffre3d for row 2.
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    ' With the piece snapped at Left 100, Top 200, the control
                                    ' must be at Left 70, Top 200.
                                    If triangle60_2.Left - 30 = ctrl2.Left And triangle60_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                        d = d + 2
                    Loop Until d > 5
                    c = c + 1

                Loop Until c > 61


            End If
            ''''''''' triangle du dessus droite
            ''''''''''''''''''''''''''

            'triangle du gauche

            'test sur le triangle de gauche, la position de triangle60_2=position triangle gauche et triangle top = triangle top?
            If trg3 = 1 Then
                ' Right neighbour for branch 3. In this branch trh3 flags this right-hand
                ' neighbour, and its g value becomes chiffre4g for row 3.
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    ' With the piece at Left 100, Top 200, the control must be at
                                    ' Left 130, Top 200, and its couleur must be 3 or 4.
                                    If triangle60_2.Left + 30 = ctrl3.Left And triangle60_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                        g = g + 2
                    Loop Until g > 5
                    f = f + 1

                Loop Until f > 61
            End If
            ''''''''' triangle de gauche

            h = 1
            ' The overlap check again, this time for the position branch 3 snapped to.
            Do
                i = 2
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle60_2.Top = ctrl4.Top And triangle60_2.Left = ctrl4.Left And ctrl4.Name <> "triangle60_2" Then
                                    triangle60_2.Enabled = True
                                    triangle60_2.Top = triangle60_1.Top
                                    triangle60_2.Left = triangle60_1.Left
                                    triangle60_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                    i = i + 2
                Loop Until i > 6
                h = h + 1

            Loop Until h > 61

            ' Form for branch 3. Row 1 pairs chiffre2b from the neighbour above with chiffre1h,
            ' row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                s3 = New calculseul
                s3.Show()
                If operation = 1 Then
                    s3.chiffre1.Text = chiffre2b
                    s3.chiffre2.Text = chiffre1h
                    s3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' For - and : the larger number comes first, and a tie puts chiffre1h first.
                    If chiffre2b > chiffre1h Then
                        s3.chiffre1.Text = chiffre2b
                        s3.chiffre2.Text = chiffre1h
                    Else
                        s3.chiffre1.Text = chiffre1h
                        s3.chiffre2.Text = chiffre2b
                    End If
                    s3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    Dim Nombre As Integer
                    Nombre = Int((2 * Rnd()) + 1)
                    mul = Nombre

                    If mul = 1 Then
                        s3.chiffre1.Text = chiffre2b
                        s3.chiffre2.Text = chiffre1h
                    Else
                        s3.chiffre1.Text = chiffre1h
                        s3.chiffre2.Text = chiffre2b
                    End If
                    s3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        s3.chiffre1.Text = chiffre2b
                        s3.chiffre2.Text = chiffre1h
                    Else
                        s3.chiffre1.Text = chiffre1h
                        s3.chiffre2.Text = chiffre2b
                    End If
                    s3.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        s3.chiffre3.Text = chiffre3d
                        s3.chiffre4.Text = chiffre1g
                        s3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            s3.chiffre3.Text = chiffre3d
                            s3.chiffre4.Text = chiffre1g
                        Else
                            s3.chiffre3.Text = chiffre1g
                            s3.chiffre4.Text = chiffre3d
                        End If
                        s3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        Dim Nombre As Integer
                        Nombre = Int((2 * Rnd()) + 1)
                        mul = Nombre

                        If mul = 1 Then
                            s3.chiffre3.Text = chiffre3d
                            s3.chiffre4.Text = chiffre1g
                        Else
                            s3.chiffre3.Text = chiffre1g
                            s3.chiffre4.Text = chiffre3d
                        End If
                        s3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            s3.chiffre3.Text = chiffre3d
                            s3.chiffre4.Text = chiffre1g
                        Else
                            s3.chiffre3.Text = chiffre1g
                            s3.chiffre4.Text = chiffre3d
                        End If
                        s3.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        s3.chiffre5.Text = chiffre4g
                        s3.chiffre6.Text = chiffre1d
                        s3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            s3.chiffre5.Text = chiffre4g
                            s3.chiffre6.Text = chiffre1d
                        Else
                            s3.chiffre5.Text = chiffre1d
                            s3.chiffre6.Text = chiffre4g
                        End If
                        s3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        Dim Nombre As Integer
                        Nombre = Int((2 * Rnd()) + 1)
                        mul = Nombre

                        If mul = 1 Then
                            s3.chiffre5.Text = chiffre4g
                            s3.chiffre6.Text = chiffre1d
                        Else
                            s3.chiffre5.Text = chiffre1d
                            s3.chiffre6.Text = chiffre4g
                        End If
                        s3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            s3.chiffre5.Text = chiffre4g
                            s3.chiffre6.Text = chiffre1d
                        Else
                            s3.chiffre5.Text = chiffre1d
                            s3.chiffre6.Text = chiffre4g
                        End If
                        s3.signe3.Text = ":"

                    End If
                End If


                ' Missing rows are handled as in the other forms, here driven by trd3 and trh3.
                If trd3 = 0 Then
                    s3.chiffre3.Text = "/"
                    s3.chiffre4.Text = "/"
                    s3.resultat2.Text = "/"
                    s3.resultat2.Enabled = 0
                End If

                If trh3 = 0 Then
                    s3.chiffre5.Text = "/"
                    s3.chiffre6.Text = "/"
                    s3.resultat3.Text = "/"
                    s3.resultat3.Enabled = 0
                End If

                If trd3 = 0 And trh3 = 0 Then
                    s3.total.Text = "/"
                    s3.total.Enabled = 0
                End If

                If chiffremultiple = 1 Then
                    s3.m1.Text = nombrechiffre & " x"
                    s3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        s3.m3.Text = nombrechiffre & " x"
                        s3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        s3.m5.Text = nombrechiffre & " x"
                        s3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No anchor was found in any branch, so the piece goes back to triangle60_1's position.
        ' This also covers a drop too close to socle1, since every anchor test includes the height
        ' condition.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_2.Top = triangle60_1.Top
            triangle60_2.Left = triangle60_1.Left
        End If


        ' A successful placement in any branch adds one to compteurtriangle and shows it in
        ' compteur. Rejected drops have already left through Exit Sub and never reach this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
