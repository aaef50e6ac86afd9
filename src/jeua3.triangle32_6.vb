' Handles the release of the draggable piece triangle32_6 on Panel1. A right release swaps it for
' triangle32_1. A left release tries to snap it beside a placed odd-numbered piece: first on that
' piece's right, then on its left, then below it. Each attempt checks the colour code of the
' touching edge through couleur_triangle and reads the edge's number through chiffrage, then
' checks the other neighbours and any placed even-numbered piece at the same spot. A colour clash
' or an overlap sends the piece back to triangle32_1's position. A kept snap opens a calculseul
' form filled with up to three number pairs and raises the placement counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each release starts from a clean state and makes up to three snap attempts in a fixed order:
    ''' right of, left of, then below a placed piece. A later attempt runs only when the earlier
    ''' ones did not snap, and every rejection ends the handler with Exit Sub before the counter at
    ''' the end is reached.
    ''' </summary>
    Private Sub triangle32_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_6.MouseUpEvent

        ' A right-click hides this piece and shows triangle32_1 in front of it. The placement checks
        ' below do not run after a right release.
        If e.button = 2 Then
            triangle32_6.Visible = False
            triangle32_1.Visible = True
            triangle32_1.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears the drag flag. A release with any button other than 1 or 2
        ' still runs all of the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' There is one form variable per snap attempt. At most one form is created per release,
        ' because the second attempt needs trg1 = 0 and the third needs both trg1 and trg2 = 0.
        Dim calc As calculseul
        Dim calc1 As calculseul
        Dim calc2 As calculseul

        ' trg1, trg2 and trg3 record which snap attempt succeeded. The trd and trh flags of the
        ' same number record which extra neighbours were found for that attempt, and so which
        ' calculseul rows get filled. They are cleared here so that nothing from a previous
        ' release leaks into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the base numbers paired with each neighbour's number in the calculseul rows.
        ' Nothing in this handler assigns them again after this point, so the second operand of
        ' every row is 1 unless couleur_triangle or chiffrage change these values.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 1

        ' Walks every odd-suffix name from triangle1_1 to triangle61_5; Step 2 from 1 gives
        ' suffixes 1, 3 and 5, so there are 183 names. Each name scans every control in Panel1.
        ' triangle32_6 has an even suffix, so it is never tested as its own anchor here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed anchors. The drop must also sit
                        ' above the base: if socle1.Top were 500 and triangle1_1.Height were 50,
                        ' Top would have to be under 450.
                        If ctrl.Enabled = False And triangle32_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight-letter prefix "triangle", so
                            ' triangle12_3 gives the key coul12_3d. couleur_triangle is called
                            ' with that key in couleur1, and its colour code is read from couleur
                            ' right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The snap window is ±10 px on both axes around the spot 30 px right
                            ' of the anchor. For an anchor at Left 100, Top 200, a drop at Left
                            ' 137, Top 195 gives offsets 7 and -5, so the piece snaps to Left 130,
                            ' Top 200.
                            If triangle32_6.Top - ctrl.Top <= 10 And triangle32_6.Top - ctrl.Top >= -10 And (triangle32_6.Left - (ctrl.Left + 30) <= 10 And triangle32_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' Colour codes 2 and 4 accept this side. Code 4 appears in every
                                ' accepted pair in this handler ({2,4}, {1,4}, {3,4}), so it
                                ' matches any side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes its key from chiffre, and the number is read
                                    ' back from chiffred. That number becomes the first operand of
                                    ' the first calculseul row.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps by copying the anchor's Top and offsetting
                                    ' Left by exactly 30. The neighbour searches that follow
                                    ' depend on this exact position, because they test with plain
                                    ' equality.
                                    triangle32_6.Top = ctrl.Top
                                    triangle32_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test the loops use to recognise anchors on later drops.
                                    triangle32_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour clash inside the window sends the piece home and
                                    ' ends the handler at once, so the left and below attempts are
                                    ' never tried on this release.
                                    triangle32_6.Top = triangle32_1.Top
                                    triangle32_6.Left = triangle32_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, look for a placed odd piece exactly 30 px further right at the
        ' same Top. The test is exact rather than windowed because the piece now sits on snapped
        ' coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If (triangle32_6.Left + 30) = ctrl2.Left And triangle32_6.Top = ctrl2.Top Then
                                    ' The neighbour's key ending in g must carry colour 1 or 4,
                                    ' and its number goes to chiffre3g for the second row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a clash the snap has already disabled the piece, so
                                        ' it is re-enabled as well as being sent home. The
                                        ' placement counter is not raised.
                                        triangle32_6.Top = triangle32_1.Top
                                        triangle32_6.Left = triangle32_1.Left
                                        triangle32_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Next, look for a placed odd piece exactly 53 px higher with the same Left. Its key
        ' ending in b must be colour 3 or 4, and its number fills the third row through chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If (triangle32_6.Top - 53) = ctrl3.Top And triangle32_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle32_6.Top = triangle32_1.Top
                                        triangle32_6.Left = triangle32_1.Left
                                        triangle32_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against placed even-numbered pieces (suffixes 2, 4 and 6) at exactly the
        ' same Top and Left. It runs even when trg1 is 0, so an exact overlap at the drop point
        ' sends the piece home before the left and below attempts are made.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because, after a snap, this piece is itself
                            ' disabled and has an even suffix, so without it the piece would match
                            ' itself and always be rejected.
                            If triangle32_6.Top = ctrl4.Top And triangle32_6.Left = ctrl4.Left And ctrl4.Name <> "triangle32_6" Then
                                triangle32_6.Enabled = True
                                triangle32_6.Top = triangle32_1.Top
                                triangle32_6.Left = triangle32_1.Left
                                triangle32_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form is opened only after every rejection check has passed. Each row pairs a
        ' neighbour's number with a base number, and the sign is chosen by operation: 1 is +, 2 is
        ' -, 3 is x and 4 is :.
        If trg1 = 1 Then
            calc = New calculseul
            calc.Show()

            ' Addition keeps a fixed order, with the neighbour's number first.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. With chiffre2d = 3 and chiffre1g =
                ' 7, 3 > 7 is false, so the row reads 7 - 3. Ties take the else branch, which
                ' changes nothing since the values are equal.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the timer. 2 * Rnd() + 1 lies in [1, 3), so
                ' Int gives 1 or 2: Rnd = 0.7 gives 2.4, mul = 2, and the base number is placed
                ' first.
                Randomize()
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
                ' Division also puts the larger number first, so the quotient is never below 1
                ' when both numbers are positive.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If

            ' The second row is filled only if the right-hand neighbour was found; otherwise the
            ' block further down writes "/" into it.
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
                    ' Each row flips its own coin, so the operand order in one row can differ from
                    ' the order in the others.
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

            ' The third row is filled only if the neighbour 53 px above was found.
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

            ' Missing rows show "/" and have their result box disabled. The total box is disabled
            ' only when both extra rows are missing, which leaves just the first row's result to
            ' enter.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label in a filled row gets nombrechiffre
            ' followed by " x"; for example, nombrechiffre 3 gives "3 x". Labels in missing rows
            ' are left as they were.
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

        ' Second attempt, made only if the first did not snap: place the piece 30 px left of a
        ' placed odd piece, matching that piece's key ending in g against colour 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle32_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The same ±10 px window is used, now centred 30 px left of the
                                ' anchor. An anchor at Left 100 gives a target of 70, so drops
                                ' from Left 60 to 80 at a matching Top qualify.
                                If triangle32_6.Top - ctrl.Top <= 10 And triangle32_6.Top - ctrl.Top >= -10 And triangle32_6.Left - (ctrl.Left - 30) <= 10 And triangle32_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle32_6.Top = ctrl.Top
                                        triangle32_6.Left = ctrl.Left - 30
                                        triangle32_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side snap, and nothing
                                        ' else in this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle32_6.Top = triangle32_1.Top
                                        triangle32_6.Left = triangle32_1.Left
                                        ' This return path does not re-enable the piece, unlike
                                        ' the neighbour rejections that follow a snap.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Look for a neighbour exactly 30 px further left at the same Top. Its key ending in d
            ' must be colour 2 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle32_6.Left - 30) = ctrl2.Left And triangle32_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle32_6.Top = triangle32_1.Top
                                            triangle32_6.Left = triangle32_1.Left
                                            triangle32_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Look for a neighbour 53 px above with the same Left, as in the first attempt. Its
            ' number goes into the same chiffre4b variable.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If (triangle32_6.Top - 53) = ctrl3.Top And triangle32_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle32_6.Top = triangle32_1.Top
                                            triangle32_6.Left = triangle32_1.Left
                                            triangle32_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap check as after the first attempt, and again it runs whether or not this
            ' attempt snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_6.Top = ctrl4.Top And triangle32_6.Left = ctrl4.Left And ctrl4.Name <> "triangle32_6" Then
                                    triangle32_6.Enabled = True
                                    triangle32_6.Top = triangle32_1.Top
                                    triangle32_6.Left = triangle32_1.Left
                                    triangle32_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with
            ' chiffre1h. This mirrors the first form with left and right swapped.
            If trg2 = 1 Then
                calc1 = New calculseul
                calc1.Show()

                If operation = 1 Then
                    calc1.chiffre1.Text = chiffre2g
                    calc1.chiffre2.Text = chiffre1d
                    calc1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction and division the larger of each pair is written first, in
                    ' the same way as for the first form.
                    If chiffre2g > chiffre1d Then
                        calc1.chiffre1.Text = chiffre2g
                        calc1.chiffre2.Text = chiffre1d
                    Else
                        calc1.chiffre1.Text = chiffre1d
                        calc1.chiffre2.Text = chiffre2g
                    End If
                    calc1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This is the same random coin flip for operand order, giving mul 1 or 2.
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

                ' The same "/" filling and disabling rules as for the first form apply, keyed on
                ' trd2 and trh2.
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
                ' The multiplier labels follow the same rule, shown only for rows that were found.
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

        ' Third attempt, made only if neither side snap happened: place the piece directly below a
        ' placed odd piece, 53 px lower, matching that piece's key ending in b against colour 3 or
        ' 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle32_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The window is centred on the anchor's Top plus 53. With the
                                ' anchor at Top 200 and a drop at Top 258, 258 - 200 - 53 = 5 is
                                ' inside ±10, so the piece snaps to Top 253 at the anchor's Left.
                                If (triangle32_6.Top - ctrl.Top - 53 <= 10 And triangle32_6.Top - ctrl.Top - 53 >= -10 And (triangle32_6.Left - ctrl.Left <= 10 And triangle32_6.Left - ctrl.Left >= -10)) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle32_6.Top = ctrl.Top + 53
                                        triangle32_6.Left = ctrl.Left
                                        triangle32_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' This return path also leaves Enabled untouched and exits
                                        ' before the overlap check.
                                        triangle32_6.Top = triangle32_1.Top
                                        triangle32_6.Left = triangle32_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Look for a left neighbour at exactly Left - 30 and the same Top. Its key ending in d
            ' must be colour 2 or 4, and its number goes to chiffre3d for the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle32_6.Left - 30) = ctrl2.Left And triangle32_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_6.Top = triangle32_1.Top
                                            triangle32_6.Left = triangle32_1.Left
                                            triangle32_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Here the third row comes from the right neighbour at Left + 30 with a key ending in
            ' g of colour 1 or 4, not from a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle32_6.Left + 30) = ctrl3.Left And triangle32_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle32_6.Top = triangle32_1.Top
                                            triangle32_6.Left = triangle32_1.Left
                                            triangle32_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same exact-overlap check against placed even-numbered pieces, run before the form is
            ' created.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_6.Top = ctrl4.Top And triangle32_6.Left = ctrl4.Left And ctrl4.Name <> "triangle32_6" Then
                                    triangle32_6.Enabled = True
                                    triangle32_6.Top = triangle32_1.Top
                                    triangle32_6.Left = triangle32_1.Left
                                    triangle32_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d.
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
                    ' This is the same coin flip for operand order; mul = 1 puts the neighbour's
                    ' number first.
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

                ' Missing rows are blanked with "/" exactly as in the other two forms.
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

        ' If nothing snapped, return to triangle32_1's spot. The piece is still enabled, since
        ' only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_6.Top = triangle32_1.Top
            triangle32_6.Left = triangle32_1.Left
        End If

        ' Counts kept placements only. Every rejection path exits earlier, so a piece that was
        ' sent home is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
