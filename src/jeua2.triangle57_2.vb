' Handles the mouse release on the piece triangle57_2. A right release swaps it for triangle57_3;
' any other release tries to lock it against a piece already placed in Panel1. Placement is tried
' in a fixed order: to the right of a piece, then to its left, then below it. Each try scans
' controls named triangleA_B with an odd B, snaps within 10 pixels, and checks the touching sides
' through couleur_triangle and chiffrage. After a snap, exact-position scans look for further
' neighbours and for an even-numbered piece already in the same spot. On success a new calculseul
' form is filled with number pairs and signs chosen by operation, and the counter grows; on any
' rejection the piece returns to triangle57_1's position.
Partial Public Class jeua2
    Inherits Form

    Private Sub triangle57_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_2.MouseUpEvent
        ' At most one of these three forms is created per release, because the left placement runs
        ' only when the right placement found nothing, and the below placement only when neither
        ' did.
        Dim calculresultat As calculseul
        Dim calculresultat1 As calculseul
        Dim calculresultat2 As calculseul

        ' Right click swaps this piece for triangle57_3. The rest of the handler does not run after
        ' a right release.
        If e.button = vbRightButton Then
            triangle57_2.Visible = False
            triangle57_3.Visible = True
            ' BringToFront lifts triangle57_3 to the top of the z-order, so it is not drawn
            ' beneath pieces it overlaps.
            triangle57_3.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. A middle release leaves it unchanged but still
        ' runs the placement logic below.
        If e.button = vbLeftButton Then
            _mouseDown = False
        End If

        ' These flags are not declared in this handler, so they keep their values between events.
        ' Clearing them first stops a match from an earlier release from producing a form or a
        ' count now. The g, d and h flags of each group record the first, second and third rows of
        ' the calculation.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this piece's sides. Each is paired on the calculation form with the
        ' number of the touching side of a neighbour: g with a piece on its left, d with a piece
        ' on its right, h with the piece above.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1h = 1

        ' Builds every name triangleA_B for A from 1 to 61 and B in 1, 3, 5, which is 183 names.
        ' For each name it walks all Panel1 controls to find the one with that name; names with no
        ' control are skipped.
        a = 1
        Do While a <= 61
            b = 1
            Do While b <= 5
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, because a snapped piece is disabled. The
                        ' dragged piece must also sit above socle1 by at least one piece height:
                        ' with socle1.Top 500 and a height of 50, its Top must be under 450.
                        If ctrl.Enabled = False And triangle57_2.Top < socle1.Top - triangle1_1.Height Then


                            ' "triangle" has eight characters, so Mid from position 9 takes the
                            ' suffix after it, and a length of 12 covers any suffix here;
                            ' "triangle12_3" gives "coul12_3d". couleur1 is set just before
                            ' couleur_triangle runs, and couleur is tested after it.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Snap window of plus or minus 10 pixels around the spot 30 pixels
                            ' right of ctrl at the same Top. Example: ctrl at Left 100, Top 200
                            ' and the piece at Left 135, Top 195 give offsets 5 and -5, so it
                            ' snaps to Left 130, Top 200.
                            If triangle57_2.Top - ctrl.Top <= 10 And triangle57_2.Top - ctrl.Top >= -10 And triangle57_2.Left - (ctrl.Left + 30) <= 10 And triangle57_2.Left - (ctrl.Left + 30) >= -10 Then


                                ' On this side only couleur 2 or 4 is accepted; any other value
                                ' rejects the drop outright.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The same name is passed to chiffrage. The result is copied
                                    ' into chiffre2d at once, because chiffred is read again after
                                    ' later chiffrage calls in this handler.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Sets the exact coordinates so the neighbour scans below can
                                    ' use plain equality. Disabling marks the piece as placed for
                                    ' the disabled-control tests here and in later scans. The For
                                    ' Each does not stop after a snap, so the remaining names are
                                    ' still tested against the new position.
                                    triangle57_2.Top = ctrl.Top
                                    triangle57_2.Left = ctrl.Left + 30
                                    triangle57_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Rejection returns the piece to triangle57_1's position and
                                    ' exits, so no form is opened and the counter is not touched.
                                    triangle57_2.Top = triangle57_1.Top
                                    triangle57_2.Left = triangle57_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
                ' Stepping by 2 keeps B at 1, 3 and 5.
                b = b + 2
            Loop
            a = a + 1
        Loop

        ' Looks for a placed piece directly to the right, but only after a snap to the right of a
        ' piece.
        If trg1 = 1 Then

            c = 1
            Do While c <= 61
                d = 1
                Do While d <= 5
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Checks the g side of a disabled piece exactly 30 pixels to the
                                ' right at the same Top. There is no tolerance here because the
                                ' snap already set exact coordinates.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle57_2.Left + 30 = ctrl2.Left And triangle57_2.Top = ctrl2.Top Then
                                    ' The right neighbour's g side accepts couleur 3 or 4.
                                    ' Otherwise the whole placement is undone, and the piece is
                                    ' re-enabled because the snap disabled it.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' Keeps the neighbour's number for the second row and sets
                                        ' trd1 so that row is filled on the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle57_2.Top = triangle57_1.Top
                                        triangle57_2.Left = triangle57_1.Left
                                        triangle57_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop
                c = c + 1
            Loop
        End If


        ' Looks for a placed piece exactly 53 pixels higher at the same Left and reads its b side.
        ' Any couleur from 1 to 4 is accepted; any other value undoes the placement.
        If trg1 = 1 Then

            f = 1
            Do While f <= 61
                g = 1
                Do While g <= 5
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle57_2.Top - 53 = ctrl3.Top And triangle57_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle57_2.Top = triangle57_1.Top
                                        triangle57_2.Left = triangle57_1.Left
                                        triangle57_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop
        End If

        ' Overlap scan over even-numbered names (B in 2, 4, 6). If a disabled one sits at exactly
        ' this piece's position, the drop is undone. The name test skips triangle57_2 itself,
        ' since it is even-numbered and disabled after a snap and would otherwise match its own
        ' position. The scan runs whether or not a snap happened.
        h = 1
        Do While h <= 61
            i = 2
            Do While i <= 6
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle57_2.Top = ctrl4.Top And triangle57_2.Left = ctrl4.Left And ctrl4.Name <> "triangle57_2" Then
                                triangle57_2.Enabled = True
                                triangle57_2.Top = triangle57_1.Top
                                triangle57_2.Left = triangle57_1.Left
                                triangle57_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop
            h = h + 1
        Loop

        ' Opens a new calculseul form only when the right placement succeeded; each accepted
        ' release creates a separate form.
        If trg1 = 1 Then

            ' The form is shown before its labels are filled, so the texts below appear on a
            ' visible window.
            calculresultat = New calculseul
            calculresultat.Show()


            ' operation picks the sign and the order of each pair. Values other than 1 to 4 leave
            ' chiffre1, chiffre2 and signe1 as the form sets them.
            If operation = 1 Then
                calculresultat.chiffre1.Text = chiffre2d
                calculresultat.chiffre2.Text = chiffre1g
                calculresultat.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first, and a tie goes to chiffre1g. With
                ' chiffre2d 2 and chiffre1g 3 the row reads 3 - 2.
                If chiffre2d > chiffre1g Then
                    calculresultat.chiffre1.Text = chiffre2d
                    calculresultat.chiffre2.Text = chiffre1g
                Else
                    calculresultat.chiffre1.Text = chiffre1g
                    calculresultat.chiffre2.Text = chiffre2d
                End If


                calculresultat.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. The two factors are therefore shown in random order. Randomize reseeds
                ' from the system timer on each call.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculresultat.chiffre1.Text = chiffre2d
                    calculresultat.chiffre2.Text = chiffre1g
                Else
                    calculresultat.chiffre1.Text = chiffre1g
                    calculresultat.chiffre2.Text = chiffre2d
                End If


                calculresultat.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the dividend is
                ' never the smaller of the pair.
                If chiffre2d > chiffre1g Then
                    calculresultat.chiffre1.Text = chiffre2d
                    calculresultat.chiffre2.Text = chiffre1g
                Else
                    calculresultat.chiffre1.Text = chiffre1g
                    calculresultat.chiffre2.Text = chiffre2d
                End If

                calculresultat.signe1.Text = ":"

            End If

            ' The second row pairs the right neighbour's g number with this piece's d number, and
            ' only when trd1 was set.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculresultat.chiffre3.Text = chiffre3g
                    calculresultat.chiffre4.Text = chiffre1d
                    calculresultat.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculresultat.chiffre3.Text = chiffre3g
                        calculresultat.chiffre4.Text = chiffre1d
                    Else
                        calculresultat.chiffre3.Text = chiffre1d
                        calculresultat.chiffre4.Text = chiffre3g
                    End If

                    calculresultat.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculresultat.chiffre3.Text = chiffre3g
                        calculresultat.chiffre4.Text = chiffre1d
                    Else
                        calculresultat.chiffre3.Text = chiffre1d
                        calculresultat.chiffre4.Text = chiffre3g
                    End If

                    calculresultat.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculresultat.chiffre3.Text = chiffre3g
                        calculresultat.chiffre4.Text = chiffre1d
                    Else
                        calculresultat.chiffre3.Text = chiffre1d
                        calculresultat.chiffre4.Text = chiffre3g
                    End If

                    calculresultat.signe2.Text = ":"

                End If

            End If

            ' The third row pairs the b number of the piece above with this piece's h number.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculresultat.chiffre5.Text = chiffre4b
                    calculresultat.chiffre6.Text = chiffre1h
                    calculresultat.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculresultat.chiffre5.Text = chiffre4b
                        calculresultat.chiffre6.Text = chiffre1h
                    Else
                        calculresultat.chiffre5.Text = chiffre1h
                        calculresultat.chiffre6.Text = chiffre4b
                    End If

                    calculresultat.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculresultat.chiffre5.Text = chiffre4b
                        calculresultat.chiffre6.Text = chiffre1h
                    Else
                        calculresultat.chiffre5.Text = chiffre1h
                        calculresultat.chiffre6.Text = chiffre4b
                    End If

                    calculresultat.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculresultat.chiffre5.Text = chiffre4b
                        calculresultat.chiffre6.Text = chiffre1h
                    Else
                        calculresultat.chiffre5.Text = chiffre1h
                        calculresultat.chiffre6.Text = chiffre4b
                    End If

                    calculresultat.signe3.Text = ":"

                End If

            End If

            ' A row with no neighbour shows "/" in both number boxes, and its answer box is
            ' disabled so it cannot be filled.
            If trd1 = 0 Then
                calculresultat.chiffre3.Text = "/"
                calculresultat.chiffre4.Text = "/"

                calculresultat.resultat2.Text = "/"
                calculresultat.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                calculresultat.chiffre5.Text = "/"
                calculresultat.chiffre6.Text = "/"
                calculresultat.resultat3.Text = "/"
                calculresultat.resultat3.Enabled = False
            End If


            ' The total box is disabled only when the first row is the only one filled.
            If trd1 = 0 And trh1 = 0 Then
                calculresultat.total.Text = "/"
                calculresultat.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's number labels show nombrechiffre
            ' followed by " x". The first row always gets them; rows two and three follow their
            ' flags.
            If chiffremultiple = 1 Then
                calculresultat.m1.Text = (nombrechiffre).ToString + " x"
                calculresultat.m2.Text = (nombrechiffre).ToString + " x"

                If trd1 = 1 Then
                    calculresultat.m3.Text = (nombrechiffre).ToString + " x"
                    calculresultat.m4.Text = (nombrechiffre).ToString + " x"
                End If

                If trh1 = 1 Then
                    calculresultat.m5.Text = (nombrechiffre).ToString + " x"
                    calculresultat.m6.Text = (nombrechiffre).ToString + " x"
                End If

            End If


        End If

        ' Second placement: to the left of a placed piece. It runs only when the right placement
        ' found nothing.
        If trg1 = 0 Then

            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle57_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Reads the g side of the candidate. The window is centred 30
                                ' pixels left of ctrl: with ctrl at Left 100, a piece at Left 62
                                ' has offset -8 and snaps to Left 70.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                If triangle57_2.Top - ctrl.Top <= 10 And triangle57_2.Top - ctrl.Top >= -10 And triangle57_2.Left - (ctrl.Left - 30) <= 10 And triangle57_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The left placement accepts couleur 3 or 4 on the candidate's
                                    ' g side.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' Keeps the candidate's g number for the first row; it is
                                        ' paired with this piece's d number on the form.
                                        chiffre2g = chiffreg

                                        triangle57_2.Top = ctrl.Top
                                        triangle57_2.Left = ctrl.Left - 30
                                        triangle57_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle57_2.Top = triangle57_1.Top
                                        triangle57_2.Left = triangle57_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop


            ' Looks for a placed piece exactly 30 pixels further left at the same Top and reads
            ' its d side, which accepts couleur 2 or 4.
            If trg2 = 1 Then

                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle57_2.Left - 30 = ctrl2.Left And triangle57_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle57_2.Top = triangle57_1.Top
                                            triangle57_2.Left = triangle57_1.Left
                                            triangle57_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If


            ' The piece above is found exactly as in the right placement: 53 pixels higher, same
            ' Left, b side, couleur 1 to 4.
            If trg2 = 1 Then


                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle57_2.Top - 53 = ctrl3.Top And triangle57_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle57_2.Top = triangle57_1.Top
                                            triangle57_2.Left = triangle57_1.Left
                                            triangle57_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' Same overlap scan as before, run again for this branch whether or not it snapped.
            h = 1
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_2.Top = ctrl4.Top And triangle57_2.Left = ctrl4.Left And ctrl4.Name <> "triangle57_2" Then
                                    triangle57_2.Enabled = True
                                    triangle57_2.Top = triangle57_1.Top
                                    triangle57_2.Left = triangle57_1.Left
                                    triangle57_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop

            ' Form pairs for the left placement: chiffre2g with chiffre1d, then the left
            ' neighbour's chiffre3d with chiffre1g, then chiffre4b from above with chiffre1h.
            If trg2 = 1 Then

                calculresultat1 = New calculseul
                calculresultat1.Show()


                ' The operation handling matches the first form: larger first for subtraction and
                ' division, random order for multiplication.
                If operation = 1 Then
                    calculresultat1.chiffre1.Text = chiffre2g
                    calculresultat1.chiffre2.Text = chiffre1d
                    calculresultat1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculresultat1.chiffre1.Text = chiffre2g
                        calculresultat1.chiffre2.Text = chiffre1d
                    Else
                        calculresultat1.chiffre1.Text = chiffre1d
                        calculresultat1.chiffre2.Text = chiffre2g
                    End If


                    calculresultat1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculresultat1.chiffre1.Text = chiffre2g
                        calculresultat1.chiffre2.Text = chiffre1d
                    Else
                        calculresultat1.chiffre1.Text = chiffre1d
                        calculresultat1.chiffre2.Text = chiffre2g
                    End If


                    calculresultat1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculresultat1.chiffre1.Text = chiffre2g
                        calculresultat1.chiffre2.Text = chiffre1d
                    Else
                        calculresultat1.chiffre1.Text = chiffre1d
                        calculresultat1.chiffre2.Text = chiffre2g
                    End If

                    calculresultat1.signe1.Text = ":"

                End If

                ' The second row is filled only when a left neighbour matched; otherwise the "/"
                ' block below marks it empty.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculresultat1.chiffre3.Text = chiffre3d
                        calculresultat1.chiffre4.Text = chiffre1g
                        calculresultat1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculresultat1.chiffre3.Text = chiffre3d
                            calculresultat1.chiffre4.Text = chiffre1g
                        Else
                            calculresultat1.chiffre3.Text = chiffre1g
                            calculresultat1.chiffre4.Text = chiffre3d
                        End If

                        calculresultat1.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculresultat1.chiffre3.Text = chiffre3d
                            calculresultat1.chiffre4.Text = chiffre1g
                        Else
                            calculresultat1.chiffre3.Text = chiffre1g
                            calculresultat1.chiffre4.Text = chiffre3d
                        End If

                        calculresultat1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculresultat1.chiffre3.Text = chiffre3d
                            calculresultat1.chiffre4.Text = chiffre1g
                        Else
                            calculresultat1.chiffre3.Text = chiffre1g
                            calculresultat1.chiffre4.Text = chiffre3d
                        End If

                        calculresultat1.signe2.Text = ":"

                    End If

                End If

                ' The third row depends on trh2, the piece found above, not on the left neighbour.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculresultat1.chiffre5.Text = chiffre4b
                        calculresultat1.chiffre6.Text = chiffre1h
                        calculresultat1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculresultat1.chiffre5.Text = chiffre4b
                            calculresultat1.chiffre6.Text = chiffre1h
                        Else
                            calculresultat1.chiffre5.Text = chiffre1h
                            calculresultat1.chiffre6.Text = chiffre4b
                        End If

                        calculresultat1.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculresultat1.chiffre5.Text = chiffre4b
                            calculresultat1.chiffre6.Text = chiffre1h
                        Else
                            calculresultat1.chiffre5.Text = chiffre1h
                            calculresultat1.chiffre6.Text = chiffre4b
                        End If

                        calculresultat1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculresultat1.chiffre5.Text = chiffre4b
                            calculresultat1.chiffre6.Text = chiffre1h
                        Else
                            calculresultat1.chiffre5.Text = chiffre1h
                            calculresultat1.chiffre6.Text = chiffre4b
                        End If

                        calculresultat1.signe3.Text = ":"

                    End If

                End If


                ' Rows without a neighbour are blanked with "/" after the filling, so a matched
                ' row is never overwritten.
                If trd2 = 0 Then
                    calculresultat1.chiffre3.Text = "/"
                    calculresultat1.chiffre4.Text = "/"
                    calculresultat1.resultat2.Text = "/"
                    calculresultat1.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calculresultat1.chiffre5.Text = "/"
                    calculresultat1.chiffre6.Text = "/"
                    calculresultat1.resultat3.Text = "/"
                    calculresultat1.resultat3.Enabled = False

                End If

                ' With neither extra neighbour, only the first row stays usable, and the total box
                ' is disabled.
                If trd2 = 0 And trh2 = 0 Then
                    calculresultat1.total.Text = "/"
                    calculresultat1.total.Enabled = False
                End If

                ' The multiplier labels follow the same flags as the rows they belong to.
                If chiffremultiple = 1 Then
                    calculresultat1.m1.Text = (nombrechiffre).ToString + " x"
                    calculresultat1.m2.Text = (nombrechiffre).ToString + " x"

                    If trd2 = 1 Then
                        calculresultat1.m3.Text = (nombrechiffre).ToString + " x"
                        calculresultat1.m4.Text = (nombrechiffre).ToString + " x"
                    End If

                    If trh2 = 1 Then
                        calculresultat1.m5.Text = (nombrechiffre).ToString + " x"
                        calculresultat1.m6.Text = (nombrechiffre).ToString + " x"
                    End If

                End If
            End If

        End If

        ' Third placement: below a placed piece. It runs only when neither side placement matched.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle57_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below ctrl at the same Left.
                                ' With ctrl.Top 200, a piece at Top 250 gives 250 - 200 - 53 = -3,
                                ' which is inside, so it snaps to Top 253.
                                If triangle57_2.Top - ctrl.Top - 53 <= 10 And triangle57_2.Top - ctrl.Top - 53 >= -10 And triangle57_2.Left - ctrl.Left <= 10 And triangle57_2.Left - ctrl.Left >= -10 Then
                                    ' The candidate's b side accepts any couleur from 1 to 4.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' Placing the piece exactly 53 pixels lower makes its left
                                        ' and right neighbours testable with exact offsets next.
                                        triangle57_2.Top = ctrl.Top + 53
                                        triangle57_2.Left = ctrl.Left
                                        triangle57_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle57_2.Top = triangle57_1.Top
                                        triangle57_2.Left = triangle57_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' Looks for a left neighbour exactly 30 pixels away at the same Top and reads its d
            ' side, stored in chiffre3d.
            If trg3 = 1 Then

                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle57_2.Left - 30 = ctrl2.Left And triangle57_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle57_2.Top = triangle57_1.Top
                                            triangle57_2.Left = triangle57_1.Left
                                            triangle57_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If

            ' In this branch the third row comes from the right neighbour's g side, not from a
            ' piece above. The number goes into chiffre4g and the flag into trh3.
            If trg3 = 1 Then

                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle57_2.Left + 30 = ctrl3.Left And triangle57_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle57_2.Top = triangle57_1.Top
                                            triangle57_2.Left = triangle57_1.Left
                                            triangle57_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' Overlap scan repeated for the below placement.
            h = 1
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_2.Top = ctrl4.Top And triangle57_2.Left = ctrl4.Left And ctrl4.Name <> "triangle57_2" Then
                                    triangle57_2.Enabled = True
                                    triangle57_2.Top = triangle57_1.Top
                                    triangle57_2.Left = triangle57_1.Left
                                    triangle57_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop

            ' Form pairs for the below placement: chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then

                calculresultat2 = New calculseul
                calculresultat2.Show()


                ' Subtraction and division put the larger value first, with ties going to this
                ' piece's own number.
                If operation = 1 Then
                    calculresultat2.chiffre1.Text = chiffre2b
                    calculresultat2.chiffre2.Text = chiffre1h
                    calculresultat2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculresultat2.chiffre1.Text = chiffre2b
                        calculresultat2.chiffre2.Text = chiffre1h
                    Else
                        calculresultat2.chiffre1.Text = chiffre1h
                        calculresultat2.chiffre2.Text = chiffre2b
                    End If


                    calculresultat2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculresultat2.chiffre1.Text = chiffre2b
                        calculresultat2.chiffre2.Text = chiffre1h
                    Else
                        calculresultat2.chiffre1.Text = chiffre1h
                        calculresultat2.chiffre2.Text = chiffre2b
                    End If

                    calculresultat2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculresultat2.chiffre1.Text = chiffre2b
                        calculresultat2.chiffre2.Text = chiffre1h
                    Else
                        calculresultat2.chiffre1.Text = chiffre1h
                        calculresultat2.chiffre2.Text = chiffre2b
                    End If

                    calculresultat2.signe1.Text = ":"

                End If

                ' The second row uses the left neighbour's d number against this piece's g number.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculresultat2.chiffre3.Text = chiffre3d
                        calculresultat2.chiffre4.Text = chiffre1g
                        calculresultat2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculresultat2.chiffre3.Text = chiffre3d
                            calculresultat2.chiffre4.Text = chiffre1g
                        Else
                            calculresultat2.chiffre3.Text = chiffre1g
                            calculresultat2.chiffre4.Text = chiffre3d
                        End If

                        calculresultat2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculresultat2.chiffre3.Text = chiffre3d
                            calculresultat2.chiffre4.Text = chiffre1g
                        Else
                            calculresultat2.chiffre3.Text = chiffre1g
                            calculresultat2.chiffre4.Text = chiffre3d
                        End If

                        calculresultat2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculresultat2.chiffre3.Text = chiffre3d
                            calculresultat2.chiffre4.Text = chiffre1g
                        Else
                            calculresultat2.chiffre3.Text = chiffre1g
                            calculresultat2.chiffre4.Text = chiffre3d
                        End If

                        calculresultat2.signe2.Text = ":"

                    End If
                End If

                ' The third row uses the right neighbour's g number against this piece's d number.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculresultat2.chiffre5.Text = chiffre4g
                        calculresultat2.chiffre6.Text = chiffre1d
                        calculresultat2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculresultat2.chiffre5.Text = chiffre4g
                            calculresultat2.chiffre6.Text = chiffre1d
                        Else
                            calculresultat2.chiffre5.Text = chiffre1d
                            calculresultat2.chiffre6.Text = chiffre4g
                        End If

                        calculresultat2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculresultat2.chiffre5.Text = chiffre4g
                            calculresultat2.chiffre6.Text = chiffre1d
                        Else
                            calculresultat2.chiffre5.Text = chiffre1d
                            calculresultat2.chiffre6.Text = chiffre4g
                        End If

                        calculresultat2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculresultat2.chiffre5.Text = chiffre4g
                            calculresultat2.chiffre6.Text = chiffre1d
                        Else
                            calculresultat2.chiffre5.Text = chiffre1d
                            calculresultat2.chiffre6.Text = chiffre4g
                        End If

                        calculresultat2.signe3.Text = ":"

                    End If

                End If


                ' An unmatched row is blanked, and its answer box is disabled so only real pairs
                ' take input.
                If trd3 = 0 Then
                    calculresultat2.chiffre3.Text = "/"
                    calculresultat2.chiffre4.Text = "/"
                    calculresultat2.resultat2.Text = "/"
                    calculresultat2.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calculresultat2.chiffre5.Text = "/"
                    calculresultat2.chiffre6.Text = "/"
                    calculresultat2.resultat3.Text = "/"
                    calculresultat2.resultat3.Enabled = False

                End If

                ' The total box is disabled only when both extra rows are empty.
                If trd3 = 0 And trh3 = 0 Then
                    calculresultat2.total.Text = "/"
                    calculresultat2.total.Enabled = False
                End If

                ' The multiplier labels of rows two and three appear only for rows that were
                ' filled.
                If chiffremultiple = 1 Then
                    calculresultat2.m1.Text = (nombrechiffre).ToString + " x"
                    calculresultat2.m2.Text = (nombrechiffre).ToString + " x"

                    If trd3 = 1 Then
                        calculresultat2.m3.Text = (nombrechiffre).ToString + " x"
                        calculresultat2.m4.Text = (nombrechiffre).ToString + " x"
                    End If

                    If trh3 = 1 Then
                        calculresultat2.m5.Text = (nombrechiffre).ToString + " x"
                        calculresultat2.m6.Text = (nombrechiffre).ToString + " x"
                    End If

                End If


            End If
        End If

        ' With no snap in any branch, the piece goes back to triangle57_1's position. Rejections
        ' have already exited, so this covers only drops near no placed piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle57_2.Top = triangle57_1.Top
            triangle57_2.Left = triangle57_1.Left
        End If


        ' The counter rises by one only for an accepted placement, because every rejection exits
        ' before reaching here. Its new value is written to compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
