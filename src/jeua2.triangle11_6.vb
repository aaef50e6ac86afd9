' Decides where a released triangle11_6 piece lands on Panel1 and, when it fits, opens a
' calculseul form that pairs its numbers with its neighbours' numbers. A right release swaps it
' for triangle11_1. Otherwise three anchors are tried in order: a placed piece to its left, one to
' its right, then one above. The first anchor found within a 10-pixel tolerance snaps the piece,
' and the two other sides are then checked at exact offsets of 30 and 53 pixels. A side is
' accepted only if couleur, read after couleur1 is set and couleur_triangle is called, has the
' value that side needs; its number is read by setting chiffre and calling chiffrage. A colour
' mismatch or an overlap sends triangle11_6 back to triangle11_1's position and ends the drop,
' while an accepted drop fills the form from operation and chiffremultiple and advances
' compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse release on triangle11_6. Every early Exit Sub below leaves any flags and
    ''' chiffre values already set as they are, and the counter only moves when control reaches the
    ''' end of the method.
    ''' </summary>
    Private Sub triangle11_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_6.MouseUpEvent

        ' A right button release hides triangle11_6 and shows triangle11_1 in front. The placement
        ' checks below do not run for triangle11_6.
        If e.button = 2 Then
            triangle11_6.Visible = False
            triangle11_1.Visible = True
            triangle11_1.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. A button value other than 1 or 2 still falls
        ' through to the placement checks and leaves _mouseDown unchanged.
        If e.button = 1 Then

            _mouseDown = False

        End If


        ' Nine flags record, per attempt (1 = anchor on the left, 2 = anchor on the right, 3 =
        ' anchor above), whether the anchor and the two extra neighbours matched. They live
        ' outside this method, so they are cleared here to keep the previous drop's results from
        ' leaking into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the fixed numbers of triangle11_6 on its g, d and h sides. When the
        ' calculation form is filled, each one is paired with the number on the facing side of a
        ' neighbour.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1h = 8


        ' First attempt: find a placed piece 30 px to the left whose d side faces triangle11_6's g
        ' side. Names are rebuilt for rows 1 to 61 with odd suffixes 1, 3 and 5 only, e.g. a = 11,
        ' b = 5 gives triangle11_5. Each name is found by a full pass over Panel1.Controls, so a
        ' name with no control simply matches nothing.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a piece already placed. The height test
                        ' only accepts drops whose Top is at least one piece height above socle1;
                        ' e.g. socle1.Top 500 and triangle1_1.Height 53 require a Top below 447.
                        If ctrl.Enabled = False And triangle11_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 removes the 8-letter prefix "triangle", so
                            ' triangle3_5 gives coul3_5d; a length of 12 simply takes the rest of
                            ' the name. couleur1 must be set before couleur_triangle is called,
                            ' and couleur is read after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' Accepts a drop within 10 px either way of the spot 30 px to the
                            ' right of the neighbour. Example: a neighbour at Top 200, Left 100
                            ' and a drop at Top 205, Left 135 give differences of 5 and 5, so the
                            ' piece snaps to Top 200, Left 130.
                            If triangle11_6.Top - ctrl.Top <= 10 And triangle11_6.Top - ctrl.Top >= -10 And triangle11_6.Left - (ctrl.Left + 30) <= 10 And triangle11_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' The d side must report 1, and 4 passes on every side. Any other
                                ' value abandons the whole drop, including the two later attempts.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage works from chiffre, so chiffre is set just before
                                    ' the call; the d-side result is then taken from chiffred.
                                    chiffrage()

                                    chiffre2d = chiffred
                                    triangle11_6.Top = ctrl.Top
                                    triangle11_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same test these
                                    ' scans apply to every other control.
                                    triangle11_6.Enabled = False

                                    trg1 = 1

                                Else
                                    ' On this first failure path Enabled is left as it is. The
                                    ' later scans also set Enabled back to True, because by then
                                    ' the snap has disabled the piece.
                                    triangle11_6.Top = triangle11_1.Top
                                    triangle11_6.Left = triangle11_1.Left

                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Runs only after an anchor is found, and checks the piece directly to the right. Exact
        ' equality is enough because triangle11_6 has just been snapped, so a piece off by even
        ' one pixel is ignored.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle11_6.Left + 30 = ctrl2.Left And triangle11_6.Top = ctrl2.Top Then

                                    ' The g side must report 2 (or 4). A mismatch undoes the
                                    ' placement: the piece returns to triangle11_1's spot and is
                                    ' re-enabled so it no longer counts as placed.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffre3g is shown against chiffre1d on the second line
                                        ' of the calculation form.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        triangle11_6.Top = triangle11_1.Top
                                        triangle11_6.Left = triangle11_1.Left
                                        triangle11_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If


        ' Third check for the anchored piece: a placed piece exactly 53 px higher at the same
        ' Left. Its b side must report 3 (or 4), and its number fills chiffre4b for the third
        ' line.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                If triangle11_6.Top - 53 = ctrl3.Top And triangle11_6.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else

                                        triangle11_6.Top = triangle11_1.Top
                                        triangle11_6.Left = triangle11_1.Left
                                        triangle11_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Overlap guard, run whether or not an anchor was found. Only even suffixes 2, 4 and 6 are
        ' tested. Any disabled one at exactly the same Top and Left sends triangle11_6 back and
        ' ends the drop before the form opens or the counter moves. The name test keeps the piece
        ' from colliding with itself, since triangle11_6 falls in this range and is disabled after
        ' a snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle11_6.Top = ctrl4.Top And triangle11_6.Left = ctrl4.Left And ctrl4.Name <> "triangle11_6" Then

                                triangle11_6.Enabled = True
                                triangle11_6.Top = triangle11_1.Top
                                triangle11_6.Left = triangle11_1.Left
                                triangle11_6.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next
        Next


        If trg1 = 1 Then

            Dim calculg As New calculseul
            calculg.Show()

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves the numbers and sign of the line unset.
            If operation = 1 Then

                calculg.chiffre1.Text = chiffre2d
                calculg.chiffre2.Text = chiffre1g
                calculg.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first so the difference is not negative;
                ' e.g. chiffre2d = 3 against chiffre1g = 1 shows 3 - 1, while chiffre2d = 0 shows
                ' 1 - 0. Equal values take the Else branch, which gives the same display.
                If chiffre2d > chiffre1g Then

                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g

                Else

                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d

                End If

                calculg.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' For multiplication the order is random. Rnd lies in [0, 1), so Int(2 * Rnd + 1)
                ' is always 1 or 2; e.g. Rnd = 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g

                Else

                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d


                End If

                calculg.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first order as subtraction, so the first number is
                ' never the smaller one. Nothing here makes the quotient a whole number.
                If chiffre2d > chiffre1g Then

                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g

                Else

                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d

                End If

                calculg.signe1.Text = ":"
            End If


            If trd1 = 1 Then

                If operation = 1 Then

                    calculg.chiffre3.Text = chiffre3g
                    calculg.chiffre4.Text = chiffre1d
                    calculg.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d

                    Else

                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g

                    End If

                    calculg.signe2.Text = "-"

                ElseIf operation = 3 Then

                    ' Each line draws its own order, so two lines on the same form can put the
                    ' piece's own number on different sides.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d

                    Else

                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g


                    End If

                    calculg.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d

                    Else

                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g

                    End If

                    calculg.signe2.Text = ":"

                End If
            End If


            If trh1 = 1 Then

                If operation = 1 Then

                    calculg.chiffre5.Text = chiffre4b
                    calculg.chiffre6.Text = chiffre1h
                    calculg.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        calculg.chiffre5.Text = chiffre4b
                        calculg.chiffre6.Text = chiffre1h

                    Else

                        calculg.chiffre5.Text = chiffre1h
                        calculg.chiffre6.Text = chiffre4b

                    End If

                    calculg.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculg.chiffre5.Text = chiffre4b
                        calculg.chiffre6.Text = chiffre1h

                    Else

                        calculg.chiffre5.Text = chiffre1h
                        calculg.chiffre6.Text = chiffre4b


                    End If

                    calculg.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then

                        calculg.chiffre5.Text = chiffre4b
                        calculg.chiffre6.Text = chiffre1h

                    Else

                        calculg.chiffre5.Text = chiffre1h
                        calculg.chiffre6.Text = chiffre4b


                    End If

                    calculg.signe3.Text = ":"
                End If
            End If

            ' A line whose neighbour was not found gets "/" in its numbers and answer box, and the
            ' box is disabled so only matched pairs can be answered.
            If trd1 = 0 Then

                calculg.chiffre3.Text = "/"
                calculg.chiffre4.Text = "/"
                calculg.resultat2.Text = "/"
                calculg.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculg.chiffre5.Text = "/"
                calculg.chiffre6.Text = "/"
                calculg.resultat3.Text = "/"
                calculg.resultat3.Enabled = False
            End If

            If trd1 = 0 And trh1 = 0 Then
                calculg.total.Text = "/"
                calculg.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each number on a filled line gets the prefix
            ' nombrechiffre followed by " x"; e.g. nombrechiffre 3 makes m1 read "3 x". The labels
            ' for unfilled lines stay untouched.
            If chiffremultiple = 1 Then
                calculg.m1.Text = nombrechiffre & " x"
                calculg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    calculg.m3.Text = nombrechiffre & " x"
                    calculg.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    calculg.m5.Text = nombrechiffre & " x"
                    calculg.m6.Text = nombrechiffre & " x"

                End If


            End If

        End If

        '----------------------------------------------prochain triangle -------------------------------------

        If trg1 = 0 Then

            ' Second attempt, tried only when no left anchor matched: a placed piece 30 px to the
            ' right whose g side faces triangle11_6's d side. The same 10 px tolerance is used,
            ' centred on ctrl.Left - 30.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle11_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Example: a neighbour at Top 200, Left 100 and a drop at Top 195,
                                ' Left 78 give differences of -5 and 8, so the piece snaps to Top
                                ' 200, Left 70.
                                If triangle11_6.Top - ctrl.Top <= 10 And triangle11_6.Top - ctrl.Top >= -10 And triangle11_6.Left - (ctrl.Left - 30) <= 10 And triangle11_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle11_6.Top = ctrl.Top
                                        triangle11_6.Left = ctrl.Left - 30
                                        triangle11_6.Enabled = False

                                        trg2 = 1

                                        ' gauche is set only by this attempt and is not read
                                        ' anywhere in this method.
                                        gauche = 1

                                    Else
                                        triangle11_6.Top = triangle11_1.Top
                                        triangle11_6.Left = triangle11_1.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If


                    Next

                Next

            Next

            ' With the anchor on the right, the extra side neighbour is the piece exactly 30 px to
            ' the left. It is checked on its d side (1 or 4) and stored in chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle11_6.Left - 30 = ctrl2.Left And triangle11_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            ' The piece goes back and is re-enabled, just as in
                                            ' the first attempt's neighbour checks.
                                            triangle11_6.Top = triangle11_1.Top
                                            triangle11_6.Left = triangle11_1.Left
                                            triangle11_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' The piece above is checked exactly as in the first attempt and writes the same
            ' chiffre4b. Only one attempt builds a form per drop, so the shared value is not mixed
            ' between forms.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle11_6.Top - 53 = ctrl3.Top And triangle11_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1


                                        Else

                                            triangle11_6.Top = triangle11_1.Top
                                            triangle11_6.Left = triangle11_1.Left
                                            triangle11_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Same overlap guard as before, repeated because this attempt's snap may have moved
            ' triangle11_6 onto a new spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle11_6.Top = ctrl4.Top And triangle11_6.Left = ctrl4.Left And ctrl4.Name <> "triangle11_6" Then

                                    triangle11_6.Enabled = True
                                    triangle11_6.Top = triangle11_1.Top
                                    triangle11_6.Left = triangle11_1.Left
                                    triangle11_6.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next
            Next

            If trg2 = 1 Then

                Dim calculd As New calculseul
                calculd.Show()

                If operation = 1 Then

                    calculd.chiffre1.Text = chiffre2g
                    calculd.chiffre2.Text = chiffre1d
                    calculd.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else

                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g


                    End If


                    calculd.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d

                    Else

                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g


                    End If


                    calculd.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else

                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g


                    End If

                    calculd.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        calculd.chiffre3.Text = chiffre3d
                        calculd.chiffre4.Text = chiffre1g
                        calculd.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else

                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d


                        End If

                        calculd.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g

                        Else

                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d


                        End If
                        calculd.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g

                        Else

                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d


                        End If

                        calculd.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then

                        calculd.chiffre5.Text = chiffre4b
                        calculd.chiffre6.Text = chiffre1h
                        calculd.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            calculd.chiffre5.Text = chiffre4b
                            calculd.chiffre6.Text = chiffre1h
                        Else

                            calculd.chiffre5.Text = chiffre1h
                            calculd.chiffre6.Text = chiffre4b


                        End If


                        calculd.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculd.chiffre5.Text = chiffre4b
                            calculd.chiffre6.Text = chiffre1h
                        Else

                            calculd.chiffre5.Text = chiffre1h
                            calculd.chiffre6.Text = chiffre4b


                        End If

                        calculd.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            calculd.chiffre5.Text = chiffre4b
                            calculd.chiffre6.Text = chiffre1h

                        Else

                            calculd.chiffre5.Text = chiffre1h
                            calculd.chiffre6.Text = chiffre4b

                        End If

                        calculd.signe3.Text = ":"
                    End If
                End If

                ' Unmatched lines are blanked and disabled in the same way as in the first
                ' attempt's form.
                If trd2 = 0 Then

                    calculd.chiffre3.Text = "/"
                    calculd.chiffre4.Text = "/"
                    calculd.resultat2.Text = "/"
                    calculd.resultat2.Enabled = False
                End If

                If trh2 = 0 Then

                    calculd.chiffre5.Text = "/"
                    calculd.chiffre6.Text = "/"
                    calculd.resultat3.Text = "/"
                    calculd.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    calculd.total.Text = "/"
                    calculd.total.Enabled = False

                End If

                ' The m labels follow the same rule as in the first form: m1 and m2 always, the
                ' others only for matched lines.
                If chiffremultiple = 1 Then
                    calculd.m1.Text = nombrechiffre & " x"
                    calculd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculd.m3.Text = nombrechiffre & " x"
                        calculd.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculd.m5.Text = nombrechiffre & " x"
                        calculd.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        '---------------------------------------------------------------------------------triangle2------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then

            ' Third attempt, only when neither side anchor matched: the anchor is a placed piece
            ' above, and the drop must sit about 53 px below it at nearly the same Left.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle11_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' Example: an anchor at Top 200, Left 100 and a drop at Top 258,
                                ' Left 96 give 258 - 200 - 53 = 5 and 96 - 100 = -4. Both are
                                ' within 10, so the piece snaps to Top 253, Left 100.
                                If triangle11_6.Top - ctrl.Top - 53 <= 10 And triangle11_6.Top - ctrl.Top - 53 >= -10 And triangle11_6.Left - ctrl.Left <= 10 And triangle11_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()

                                        chiffre2b = chiffreb
                                        triangle11_6.Top = ctrl.Top + 53
                                        triangle11_6.Left = ctrl.Left
                                        triangle11_6.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle11_6.Top = triangle11_1.Top
                                        triangle11_6.Left = triangle11_1.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If


                    Next

                Next

            Next

            ' Side neighbours of a piece hanging below an anchor: the left one (30 px left, d
            ' side, 1 or 4) feeds chiffre3d and trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle11_6.Left - 30 = ctrl2.Left And triangle11_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle11_6.Top = triangle11_1.Top
                                            triangle11_6.Left = triangle11_1.Left
                                            triangle11_6.Enabled = True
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

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle11_6.Left + 30 = ctrl3.Left And triangle11_6.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else

                                            triangle11_6.Top = triangle11_1.Top
                                            triangle11_6.Left = triangle11_1.Left
                                            triangle11_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Overlap guard again, for the position reached by the snap below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle11_6.Top = ctrl4.Top And triangle11_6.Left = ctrl4.Left And ctrl4.Name <> "triangle11_6" Then

                                    triangle11_6.Enabled = True
                                    triangle11_6.Top = triangle11_1.Top
                                    triangle11_6.Left = triangle11_1.Left
                                    triangle11_6.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next
            Next

            If trg3 = 1 Then

                Dim calculd As New calculseul
                calculd.Show()

                If operation = 1 Then

                    calculd.chiffre1.Text = chiffre2b
                    calculd.chiffre2.Text = chiffre1h
                    calculd.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then

                        calculd.chiffre1.Text = chiffre2b
                        calculd.chiffre2.Text = chiffre1h
                    Else

                        calculd.chiffre1.Text = chiffre1h
                        calculd.chiffre2.Text = chiffre2b


                    End If


                    calculd.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculd.chiffre1.Text = chiffre2b
                        calculd.chiffre2.Text = chiffre1h

                    Else

                        calculd.chiffre1.Text = chiffre1h
                        calculd.chiffre2.Text = chiffre2b


                    End If


                    calculd.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then

                        calculd.chiffre1.Text = chiffre2b
                        calculd.chiffre2.Text = chiffre1h
                    Else

                        calculd.chiffre1.Text = chiffre1h
                        calculd.chiffre2.Text = chiffre2b


                    End If

                    calculd.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        calculd.chiffre3.Text = chiffre3d
                        calculd.chiffre4.Text = chiffre1g
                        calculd.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else

                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d


                        End If

                        calculd.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g

                        Else

                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d


                        End If
                        calculd.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g

                        Else

                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d


                        End If

                        calculd.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        calculd.chiffre5.Text = chiffre4g
                        calculd.chiffre6.Text = chiffre1d
                        calculd.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            calculd.chiffre5.Text = chiffre4g
                            calculd.chiffre6.Text = chiffre1d
                        Else

                            calculd.chiffre5.Text = chiffre1d
                            calculd.chiffre6.Text = chiffre4g

                        End If


                        calculd.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculd.chiffre5.Text = chiffre4g
                            calculd.chiffre6.Text = chiffre1d
                        Else

                            calculd.chiffre5.Text = chiffre1d
                            calculd.chiffre6.Text = chiffre4g

                        End If

                        calculd.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then

                            calculd.chiffre5.Text = chiffre4g
                            calculd.chiffre6.Text = chiffre1d

                        Else

                            calculd.chiffre5.Text = chiffre1d
                            calculd.chiffre6.Text = chiffre4g

                        End If

                        calculd.signe3.Text = ":"
                    End If
                End If

                ' Blanking of unmatched lines follows the same rules as in the two earlier forms.
                If trd3 = 0 Then

                    calculd.chiffre3.Text = "/"
                    calculd.chiffre4.Text = "/"
                    calculd.resultat2.Text = "/"
                    calculd.resultat2.Enabled = False
                End If

                If trh3 = 0 Then


                    calculd.chiffre5.Text = "/"
                    calculd.chiffre6.Text = "/"
                    calculd.resultat3.Text = "/"
                    calculd.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    calculd.total.Text = "/"
                    calculd.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    calculd.m1.Text = nombrechiffre & " x"
                    calculd.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculd.m3.Text = nombrechiffre & " x"
                        calculd.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculd.m5.Text = nombrechiffre & " x"
                        calculd.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Reached only if no check ended the method early. With no anchor at all, the piece
        ' returns to triangle11_1's position and Enabled is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle11_6.Top = triangle11_1.Top
            triangle11_6.Left = triangle11_1.Left

        End If

        ' The counter goes up once per accepted drop, however many neighbours matched. At most one
        ' of trg1, trg2 and trg3 can be 1, because each later attempt runs only when the earlier
        ' ones failed.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If

    End Sub

End Class
