' Handles a mouse release on the draggable piece triangle21_4 by trying to snap it beside or below
' an already fixed odd-numbered triangle in Panel1, in one of three ways tried in order: to the
' right, to the left, then below. Each attempt checks the neighbour's couleur value through
' couleur_triangle, reads the neighbour's number through chiffrage, and then checks up to two more
' neighbours around the new spot. A rejected colour, or an overlap with a fixed even-numbered
' triangle, sends the piece back to the position of triangle21_1. A successful snap opens a
' calculseul window with one to three operand pairs chosen by operation, and increments the shared
' counter shown in compteur.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release of triangle21_4. The trg, trd and trh flags record which placement and
    ''' which extra neighbours matched. chiffre2, chiffre3 and chiffre4 carry the neighbours'
    ''' numbers into the calculseul window that is filled at the end of the successful branch.
    ''' </summary>
    Private Sub triangle21_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_4.MouseUpEvent
        ' Right button hides this triangle and brings triangle21_5 to the front in its place. The
        ' placement logic below does not run after a right release.
        If e.button = 2 Then
            triangle21_4.Visible = False
            triangle21_5.Visible = True
            triangle21_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any button other than 1 or 2 still runs the whole
        ' placement logic below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags are reset on each release, so every test below starts from zero. The
        ' final checks at the end of the method read trg1, trg2 and trg3 to decide between sending
        ' the piece back and counting a placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        'chiffres calcul
        chiffre1g = 7
        ' This piece's own side values. chiffre1g is paired with a neighbour's d value, chiffre1d
        ' with a neighbour's g value, and chiffre1h with a neighbour's b value when the calculseul
        ' rows are built.
        chiffre1d = 5
        chiffre1h = 2
        'fin chiffres calcul

        For a = 1 To 61

            ' Only odd suffixes 1, 3 and 5 are scanned here, so triangle21_4 itself can never be a
            ' candidate. The 61 by 3 names are each looked up by a full scan of Panel1.Controls.
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                ' A name that matches no control is simply skipped, so gaps in the 1 to 61
                ' numbering cost only time.
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' Only disabled triangles count as anchors, which is the same flag this
                        ' handler sets on triangle21_4 once it is snapped. The piece is also
                        ' considered only while its Top is higher than socle1.Top minus
                        ' triangle1_1.Height, so a release lower than that matches nothing and
                        ' ends in the return at the bottom.
                        If ctrl.enabled = False And triangle21_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the suffix. For example, "triangle3_5" gives "3_5", so couleur1
                            ' becomes "coul3_5d", naming the d side of that anchor.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' This is a snap tolerance of plus or minus 10 px around the spot 30
                            ' px right of the anchor. For example, an anchor at Left 100 and Top
                            ' 200 with the piece released at Left 135 and Top 205 gives 135-130=5
                            ' and 205-200=5, so the piece snaps.
                            If triangle21_4.Top - ctrl.Top <= 10 And triangle21_4.Top - ctrl.Top >= -10 And triangle21_4.Left - (ctrl.Left + 30) <= 10 And _
                                triangle21_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur is read right after couleur_triangle runs with couleur1
                                ' set. On the d side only the values 3 and 4 are accepted.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred


                                    ' The piece is aligned exactly with the anchor's Top and 30 px
                                    ' to its right. The later neighbour and overlap tests compare
                                    ' exact coordinates, so they depend on this exact alignment.
                                    triangle21_4.Top = ctrl.Top
                                    triangle21_4.Left = ctrl.Left + 30
                                    triangle21_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A wrong colour at the snap spot returns the piece to
                                    ' triangle21_1's position and ends the handler with no window
                                    ' and no count. Enabled is still True at this point, so it is
                                    ' not touched.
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

        ' This second test runs only after a right-side snap. It looks for a fixed odd triangle
        ' exactly 30 px to the right of the piece's new Left at the same Top, and checks that
        ' triangle's g side against this piece's d side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The comparison is exact, not within the tolerance, because the
                                ' piece has just been aligned to whole coordinates taken from its
                                ' anchor.
                                If triangle21_4.Left + 30 = ctrl2.Left And triangle21_4.Top = ctrl2.Top Then
                                    ' On the g side only the couleur values 2 and 4 are accepted,
                                    ' so 4 passes on every side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffreg is read after chiffrage runs with chiffre set.
                                        ' The value is stored for the second row of the calculseul
                                        ' window.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A mismatch with this second neighbour undoes the snap.
                                        ' The piece goes back to triangle21_1's position and is
                                        ' re-enabled so it can be dragged again, and the handler
                                        ' exits before any window opens.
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

        ' This third test looks for a fixed odd triangle exactly 53 px above the piece at the same
        ' Left, and checks that triangle's b side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle21_4.Top - 53 = ctrl3.Top And triangle21_4.Left = ctrl3.Left Then
                                    ' On the b side only the couleur values 1 and 4 are accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' This has the same rollback as the other neighbour
                                        ' failures. The handler exits here, so trd1 may already be
                                        ' 1, but no window opens and the counter does not change.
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
        ' This checks for overlap with fixed even-numbered triangles (suffixes 2, 4 and 6). The
        ' name test excludes the piece itself, which is disabled after a snap and would otherwise
        ' match its own position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.enabled = False Then
                            ' This needs an exact Top and Left match with an already fixed even
                            ' triangle. It is reached even when trg1 is 0, but then it has no
                            ' effect unless the unsnapped piece happens to sit exactly on one.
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

        ' A new calculseul window opens on each successful right-side snap. Its fields are filled
        ' after Show, so they change while the window is already visible.
        If trg1 = 1 Then


            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' Row 1 always pairs the anchor's d value (chiffre2d) with this piece's g value
            ' (chiffre1g). operation chooses the sign and the order of the two operands.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":", the operand that compares greater is shown first. For example,
                ' chiffre2d 3 and chiffre1g 7 gives 3 > 7 false, so chiffre1 shows 7 and chiffre2
                ' shows 3. When the two are equal, chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal odds.
                ' For example, Rnd 0.3 gives Int(1.6) = 1 and Rnd 0.7 gives Int(2.4) = 2, which
                ' picks which operand of the "x" pair is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                ' An operation value other than 1 to 4 leaves row 1's operands and sign unset in
                ' the new window.
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g value (chiffre3g) with this piece's d value (chiffre1d), using the
            ' same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' Row 3 is filled only when the triangle above matched. It pairs its b value
            ' (chiffre4b) with this piece's h value (chiffre1h).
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
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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


            ' Rows without a matched neighbour show "/" and have their result box disabled, so
            ' only the rows that were filled can take an answer.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, which leaves row 1 as
            ' the single calculation.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label that was filled gets nombrechiffre
            ' followed by " x" as a prefix. Rows 2 and 3 get it only when their neighbour matched,
            ' so it is never added next to a "/".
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

        ' The left-side snap is tried only when no right-side snap happened, so one release
        ' produces at most one of the three placements.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And triangle21_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's g side is tested here, because the piece is placed
                                ' on the anchor's left.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' This uses the same plus or minus 10 px window as the right-side
                                ' snap, but centred 30 px left of the anchor. For example, an
                                ' anchor at Left 100 accepts a piece Left from 60 to 80.
                                If triangle21_4.Top - ctrl.Top <= 10 And triangle21_4.Top - ctrl.Top >= -10 And triangle21_4.Left - (ctrl.Left - 30) <= 10 And _
                                    triangle21_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg


                                        ' The piece is aligned exactly with the anchor's Top and
                                        ' 30 px to its left, then disabled so that it counts as
                                        ' fixed for later releases.
                                        triangle21_4.Top = ctrl.Top
                                        triangle21_4.Left = ctrl.Left - 30
                                        triangle21_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this left-side path. It is not
                                        ' read anywhere in this handler.
                                        gauche = 1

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

            'verif2
            If trg2 = 1 Then
                ' This looks for a fixed odd triangle exactly 30 px left of the placed piece and
                ' checks its d side (couleur 3 or 4), which is the mirror of the right-side path's
                ' second test.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle21_4.Left - 30 = ctrl2.Left And triangle21_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            ' A mismatch with the left neighbour undoes the
                                            ' placement and re-enables the piece before leaving.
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

            'verif3
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    ' This is the same triangle-above test as on the right-side
                                    ' path, 53 px higher at the same Left. It fills chiffre4b and
                                    ' trh2.
                                    If triangle21_4.Top - 53 = ctrl3.Top And triangle21_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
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

            ' This repeats the even-triangle overlap check for the left-side placement. An exact
            ' hit sends the piece back before the window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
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

            ' Here the window's row 1 pairs the anchor's g value (chiffre2g) with this piece's d
            ' value (chiffre1d), and row 2 pairs the left neighbour's d value (chiffre3d) with
            ' chiffre1g. These are the opposite sides from the right-side window.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' Row 2 follows the same ordering rules: larger first for "-" and ":", and a
                ' random order for "x".
                If trd2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Row 3 uses the triangle-above pair chiffre4b and chiffre1h, the same as on the
                ' right-side path.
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
                        mul = Int((2 * Rnd()) + 1)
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


                ' Unmatched rows are blanked with "/" and disabled, exactly as in the right-side
                ' window.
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
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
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

        ' The below-anchor placement is tried only when neither side snap succeeded.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And triangle21_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The tolerance is centred 53 px below the anchor's Top at the
                                ' same Left. For example, an anchor at Top 200 and Left 100 with
                                ' the piece at Top 258 and Left 95 gives 258-200-53=5 and
                                ' 95-100=-5, so the piece snaps to Top 253 and Left 100.
                                If triangle21_4.Top - ctrl.Top - 53 <= 10 And triangle21_4.Top - ctrl.Top - 53 >= -10 And triangle21_4.Left - ctrl.Left <= 10 And _
                                    triangle21_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' This places the piece exactly 53 px under the anchor,
                                        ' the same vertical step the other paths use for their
                                        ' triangle-above test.
                                        triangle21_4.Top = ctrl.Top + 53
                                        triangle21_4.Left = ctrl.Left
                                        triangle21_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        ' A wrong b-side colour on the anchor sends the piece back
                                        ' without re-enabling it, since it was not disabled yet.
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


            ' After a below placement, the left neighbour (30 px left, same Top) is checked on its
            ' d side and fills chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' This is an exact coordinate match against the newly aligned
                                    ' position, as in the other neighbour tests.
                                    If triangle21_4.Left - 30 = ctrl2.Left And triangle21_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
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

            'verif33
            If trg3 = 1 Then
                ' The right neighbour (30 px right, same Top) is checked on its g side. The result
                ' fills chiffre4g and trh3, so on this path row 3 shows a side pair, not the
                ' triangle-above pair.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' couleur 2 or 4 is accepted here, as for every g-side test in
                                    ' this handler.
                                    If triangle21_4.Left + 30 = ctrl3.Left And triangle21_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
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

            ' This is the final overlap check for the below placement. Any exact hit on a fixed
            ' even triangle re-enables the piece and returns it to triangle21_1's position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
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

            ' Row 1 pairs the anchor's b value (chiffre2b) with this piece's h value (chiffre1h).
            ' Row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' Row 2 uses the left neighbour's d value against this piece's g value, ordered by
                ' the same operation rules as row 1.
                If trd3 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Row 3 uses the right neighbour's g value against this piece's d value. For "-"
                ' and ":" the value that compares greater is shown first.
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
                        mul = Int((2 * Rnd()) + 1)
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


                ' When a neighbour did not match, its row shows "/" and is disabled, and the total
                ' is disabled only when both rows are empty.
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
        ' This is reached when no anchor was within tolerance or when the piece was too low
        ' against socle1. The piece returns to triangle21_1's position, and its Enabled state is
        ' left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_4.Top = triangle21_1.Top
            triangle21_4.Left = triangle21_1.Left
        End If

        ' Reaching this point with a flag set means no earlier Exit Sub fired, so the counter
        ' rises by exactly one per accepted placement and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
