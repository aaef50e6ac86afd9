' Handles a mouse release on triangle2_2 inside Panel1 by trying to snap it beside a disabled
' triangle control whose suffix is 1, 3 or 5. It tries three placements in order: to the right of
' such a control, then to its left, then below it. A placement counts only when the touching
' side's colour code fits and no disabled even-suffixed control sits on the same spot. A
' successful drop opens a calculseul window with one arithmetic line for each matching side, built
' from this piece's fixed values and the neighbours' values. Every rejection returns the piece to
' triangle2_1's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only the first placement search uses a tolerance window. Every later neighbour and overlap
    ''' test uses exact pixel equality against the snapped coordinates, so a neighbour is found only
    ''' if its Left and Top line up with those offsets to the pixel.
    ''' </summary>
    Private Sub triangle2_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_2.MouseUpEvent

        ' At most one of these windows is created per drop, because each placement attempt runs
        ' only when the earlier ones did not snap. A new window is made on every successful drop
        ' and none is reused.
        Dim calculdeux As calculseul
        Dim calcultrois As calculseul
        Dim calculquatre As calculseul

        ' A right click hides this piece and shows triangle2_3 in its place. The snap logic below
        ' does not run for triangle2_2.
        If e.button = 2 Then
            triangle2_2.Visible = False
            triangle2_3.Visible = True
            triangle2_3.BringToFront()
            Exit Sub
        End If
        ' A left-button release clears _mouseDown. The right button has already left the handler,
        ' and other buttons leave the flag as it is.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record which placement snapped (trg1, trg2, trg3) and which extra sides
        ' matched (trd*, trh*). They are form fields, so they must be cleared here; otherwise a
        ' previous drop's result would open a calculation window or bump the counter for this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's three values are fixed. chiffre1g is always paired with a neighbour's
        ' d-side value, chiffre1d with a g-side value and chiffre1h with a b-side value, in every
        ' calculation line below.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1h = 8

        '  position centrale et sud
        For a = 1 To 61
            ' Builds the names triangle1_1 to triangle61_5 with odd suffixes only. Each name is
            ' then looked up with a linear pass over Panel1.Controls, so names with no matching
            ' control are simply skipped.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls are treated as neighbours. The piece must also be
                        ' dropped with its Top above socle1.Top minus triangle1_1.Height; at or
                        ' below that line this search never snaps.
                        If ctrl.Enabled = False And triangle2_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter prefix "triangle". For
                            ' triangle12_3 it yields 12_3, so couleur1 becomes coul12_3d; the
                            ' length 12 only caps the slice.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must be set
                            ' first. The call runs for every disabled candidate, including ones
                            ' far from the drop point.
                            couleur_triangle()
                            ' Accepts a drop within plus or minus 10 pixels of the spot 30 pixels
                            ' right of the neighbour. Example: neighbour at Left 100, Top 200; a
                            ' drop at Left 125, Top 205 gives 125 − 130 = −5 and 205 − 200 = 5, so
                            ' the piece snaps to Left 130, Top 200.
                            If triangle2_2.Top - ctrl.Top <= 10 And triangle2_2.Top - ctrl.Top >= -10 And triangle2_2.Left - (ctrl.Left + 30) <= 10 And triangle2_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Code 4 passes every side test in this method. Codes 1, 2 and 3
                                ' each pass only one kind: 1 the d-side tests, 2 the g-side tests,
                                ' 3 the b-side tests.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre is built from the same name and suffix as couleur1,
                                    ' and the value is taken from chiffred right after chiffrage
                                    ' returns. Suffix g pairs with chiffreg and b with chiffreb in
                                    ' the same way.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle2_2.Top = ctrl.Top
                                    triangle2_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed under the rule this
                                    ' method uses for neighbours. The overlap scans below depend
                                    ' on that.
                                    triangle2_2.Enabled = False
                                    ' Setting trg1 skips the left and below placements further
                                    ' down. The loop still continues, so a later in-range
                                    ' neighbour can move the piece again and overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    ' A close neighbour with the wrong code sends the piece back
                                    ' to triangle2_1's spot and ends the handler, so the left and
                                    ' below placements are never tried for this drop.
                                    triangle2_2.Top = triangle2_1.Top
                                    triangle2_2.Left = triangle2_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '  position trd1

        If trg1 = 1 Then
            '  position trd1
            For c = 1 To 61
                ' With the piece snapped, this looks for a second disabled odd-suffixed control
                ' exactly 30 pixels to its right at the same Top. It uses exact equality because
                ' the piece now sits on snapped coordinates.
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour touches this piece with its g side, so
                                ' that side's code is read.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: with the piece at Left 130, Top 200, a neighbour at
                                ' Left 160, Top 200 matches.
                                If triangle2_2.Left + 30 = ctrl2.Left And triangle2_2.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second calculation line, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap fully: the piece goes back
                                        ' and is re-enabled, so it no longer counts as placed.
                                        ' trg1 stays 1, but Exit Sub means nothing reads it
                                        ' afterwards.
                                        triangle2_2.Top = triangle2_1.Top
                                        triangle2_2.Left = triangle2_1.Left
                                        triangle2_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This check runs whether or not a right-hand neighbour was found; it looks at the slot
        ' directly above the piece.
        If trg1 = 1 Then
            '  position trh1
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The control above touches this piece with its b side, so only
                                ' code 3 or 4 fits.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Above means the same Left and a Top exactly 53 smaller. A piece
                                ' at Top 200 matches a neighbour at Top 147.
                                If triangle2_2.Top - 53 = ctrl3.Top And triangle2_2.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third calculation line, paired with
                                        ' chiffre1h. The same field is reused by the left-hand
                                        ' placement.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle2_2.Top = triangle2_1.Top
                                        triangle2_2.Left = triangle2_1.Left
                                        triangle2_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '     Enabled de l'image
        For h = 1 To 61
            ' The overlap scan covers even suffixes 2, 4 and 6, which the snap searches never
            ' examine. It runs whether or not a snap happened.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is required because triangle2_2 itself has an even
                            ' suffix. Once snapped it is disabled at exactly its own position, so
                            ' without this test every snap would be rejected.
                            If triangle2_2.Top = ctrl4.Top And triangle2_2.Left = ctrl4.Left And ctrl4.Name <> "triangle2_2" Then
                                ' Another disabled piece already occupies this exact spot, so the
                                ' drop is undone and the piece is re-enabled before leaving.
                                triangle2_2.Enabled = True
                                triangle2_2.Top = triangle2_1.Top
                                triangle2_2.Left = triangle2_1.Left
                                triangle2_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        'formulation
        If trg1 = 1 Then
            ' The window is opened only after every rejection path has been passed. Show is
            ' modeless, so this handler keeps filling the window's fields after it appears.
            calculdeux = New calculseul
            calculdeux.Show()
            ' operation selects the sign: 1 gives +, 2 gives −, 3 gives x and 4 gives :. Any other
            ' value writes no operands or sign into this line.
            If operation = 1 Then
                calculdeux.chiffre1.Text = chiffre2d
                calculdeux.chiffre2.Text = chiffre1g
                calculdeux.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Subtraction and division put the operand that compares greater first.
                    ' Example: chiffre2d = 3 and chiffre1g = 5 shows 5 − 3; when the two are equal
                    ' the else branch shows the same pair.
                    If chiffre2d > chiffre1g Then
                        calculdeux.chiffre1.Text = chiffre2d
                        calculdeux.chiffre2.Text = chiffre1g
                    Else
                        calculdeux.chiffre1.Text = chiffre1g
                        calculdeux.chiffre2.Text = chiffre2d
                    End If
                    calculdeux.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 and picks
                        ' the operand order for multiplication at random. Randomize reseeds from
                        ' the system timer before each draw.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculdeux.chiffre1.Text = chiffre2d
                            calculdeux.chiffre2.Text = chiffre1g
                        Else
                            calculdeux.chiffre1.Text = chiffre1g
                            calculdeux.chiffre2.Text = chiffre2d
                        End If
                        calculdeux.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calculdeux.chiffre1.Text = chiffre2d
                                calculdeux.chiffre2.Text = chiffre1g
                            Else
                                calculdeux.chiffre1.Text = chiffre1g
                                calculdeux.chiffre2.Text = chiffre2d
                            End If
                            calculdeux.signe1.Text = ":"
                        End If
                    End If

                End If
            End If


            ' The second line is filled only when a right-hand neighbour matched, using the same
            ' operator rules with chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculdeux.chiffre3.Text = chiffre3g
                    calculdeux.chiffre4.Text = chiffre1d
                    calculdeux.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre3g = 7 and chiffre1d = 2 shows 7 − 2 or 7 : 2; with
                        ' chiffre3g = 1 the order flips to 2 − 1.
                        If chiffre3g > chiffre1d Then
                            calculdeux.chiffre3.Text = chiffre3g
                            calculdeux.chiffre4.Text = chiffre1d
                        Else
                            calculdeux.chiffre3.Text = chiffre1d
                            calculdeux.chiffre4.Text = chiffre3g
                        End If
                        calculdeux.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculdeux.chiffre3.Text = chiffre3g
                                calculdeux.chiffre4.Text = chiffre1d
                            Else
                                calculdeux.chiffre3.Text = chiffre1d
                                calculdeux.chiffre4.Text = chiffre3g
                            End If
                            calculdeux.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculdeux.chiffre3.Text = chiffre3g
                                    calculdeux.chiffre4.Text = chiffre1d
                                Else
                                    calculdeux.chiffre3.Text = chiffre1d
                                    calculdeux.chiffre4.Text = chiffre3g
                                End If
                                calculdeux.signe2.Text = ":"
                            End If
                        End If

                    End If
                End If
            End If
            ' The third line is filled only when a neighbour above matched: chiffre4b against
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculdeux.chiffre5.Text = chiffre4b
                    calculdeux.chiffre6.Text = chiffre1h
                    calculdeux.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculdeux.chiffre5.Text = chiffre4b
                            calculdeux.chiffre6.Text = chiffre1h
                        Else
                            calculdeux.chiffre5.Text = chiffre1h
                            calculdeux.chiffre6.Text = chiffre4b
                        End If
                        calculdeux.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculdeux.chiffre5.Text = chiffre4b
                                calculdeux.chiffre6.Text = chiffre1h
                            Else
                                calculdeux.chiffre5.Text = chiffre1h
                                calculdeux.chiffre6.Text = chiffre4b
                            End If
                            calculdeux.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calculdeux.chiffre5.Text = chiffre4b
                                    calculdeux.chiffre6.Text = chiffre1h
                                Else
                                    calculdeux.chiffre5.Text = chiffre1h
                                    calculdeux.chiffre6.Text = chiffre4b
                                End If
                                calculdeux.signe3.Text = ":"
                            End If
                        End If

                    End If
                End If
            End If

            ' A side with no neighbour gets "/" in both operands and its result box, and that box
            ' is disabled so only matched lines can be answered.
            If trd1 = 0 Then
                calculdeux.chiffre3.Text = "/"    ' blocage non résultat
                calculdeux.chiffre4.Text = "/"
                calculdeux.resultat2.Text = "/"
                calculdeux.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculdeux.chiffre5.Text = "/"    ' blocage non résultat
                calculdeux.chiffre6.Text = "/"
                calculdeux.resultat3.Text = "/"
                calculdeux.resultat3.Enabled = False
            End If

            ' The total is disabled only when both extra lines are missing, which leaves just the
            ' first line on the window.
            If trd1 = 0 And trh1 = 0 Then
                calculdeux.total.Text = "/"
                calculdeux.total.Enabled = False
            End If

            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written next to both
            ' operands of the first line and of each extra line whose side matched.
            If chiffremultiple = 1 Then
                calculdeux.m1.Text = nombrechiffre & " " & "x"
                calculdeux.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calculdeux.m3.Text = nombrechiffre & " " & "x"
                    calculdeux.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calculdeux.m5.Text = nombrechiffre & " " & "x"
                    calculdeux.m6.Text = nombrechiffre & " " & "x"
                End If
            End If

        End If

        ' The second placement runs only when nothing snapped to the right. It mirrors the first,
        ' placing the piece 30 pixels to the left of a neighbour.
        If trg1 = 0 Then

            '  position centrale et sud
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle2_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the piece touches the neighbour from the left, so the
                                ' neighbour's g side is read and only code 2 or 4 fits.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: neighbour at Left 100, Top 200; a drop at Left 78, Top
                                ' 195 gives 78 − 70 = 8 and 195 − 200 = −5, both within 10, so the
                                ' piece snaps to Left 70, Top 200.
                                If triangle2_2.Top - ctrl.Top <= 10 And triangle2_2.Top - ctrl.Top >= -10 And triangle2_2.Left - (ctrl.Left - 30) <= 10 And triangle2_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle2_2.Top = ctrl.Top
                                        triangle2_2.Left = ctrl.Left - 30
                                        triangle2_2.Enabled = False
                                        ' gauche is set only by this left-hand snap. It is not
                                        ' cleared at the start like the tr flags, so it keeps any
                                        ' value from earlier drops.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle2_2.Top = triangle2_1.Top
                                        triangle2_2.Left = triangle2_1.Left
                                        ' As before, a close neighbour with the wrong code ends
                                        ' the handler, so the below placement is not tried.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            '  position trd1

            If trg2 = 1 Then
                '  position trd1
                For c = 1 To 61
                    ' This looks for a further neighbour exactly 30 pixels left of the snapped
                    ' piece at the same Top, read on its d side.
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: with the piece at Left 70, Top 200, a neighbour at
                                    ' Left 40, Top 200 matches.
                                    If triangle2_2.Left - 30 = ctrl2.Left And triangle2_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d feeds the second line of this window,
                                            ' paired with chiffre1g. The below placement reuses
                                            ' the same field.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle2_2.Top = triangle2_1.Top
                                            triangle2_2.Left = triangle2_1.Left
                                            triangle2_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This above-check is the same as in the right-hand placement and writes the same
            ' chiffre4b.
            If trg2 = 1 Then
                '  position trh1
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' Example: with the piece at Top 200, a neighbour at Top 147
                                    ' and the same Left matches.
                                    If triangle2_2.Top - 53 = ctrl3.Top And triangle2_2.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle2_2.Top = triangle2_1.Top
                                            triangle2_2.Left = triangle2_1.Left
                                            triangle2_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '     Enabled de l'image
            For h = 1 To 61
                ' The overlap scan is repeated because the piece may have moved since the earlier
                ' scan, which ran before this placement was tried.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' As before, triangle2_2 must be excluded by name, or its own
                                ' disabled position would always count as an overlap.
                                If triangle2_2.Top = ctrl4.Top And triangle2_2.Left = ctrl4.Left And ctrl4.Name <> "triangle2_2" Then
                                    triangle2_2.Enabled = True
                                    triangle2_2.Top = triangle2_1.Top
                                    triangle2_2.Left = triangle2_1.Left
                                    triangle2_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            'formulation
            If trg2 = 1 Then
                ' This window is for the left-hand placement; its first line pairs the neighbour's
                ' chiffre2g with chiffre1d.
                calcultrois = New calculseul
                calcultrois.Show()
                If operation = 1 Then
                    calcultrois.chiffre1.Text = chiffre2g
                    calcultrois.chiffre2.Text = chiffre1d
                    calcultrois.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre2g = 4 and chiffre1d = 2 shows 4 − 2; with chiffre2g = 1
                        ' it shows 2 − 1.
                        If chiffre2g > chiffre1d Then
                            calcultrois.chiffre1.Text = chiffre2g
                            calcultrois.chiffre2.Text = chiffre1d
                        Else
                            calcultrois.chiffre1.Text = chiffre1d
                            calcultrois.chiffre2.Text = chiffre2g
                        End If
                        calcultrois.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcultrois.chiffre1.Text = chiffre2g
                                calcultrois.chiffre2.Text = chiffre1d
                            Else
                                calcultrois.chiffre1.Text = chiffre1d
                                calcultrois.chiffre2.Text = chiffre2g
                            End If
                            calcultrois.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcultrois.chiffre1.Text = chiffre2g
                                    calcultrois.chiffre2.Text = chiffre1d
                                Else
                                    calcultrois.chiffre1.Text = chiffre1d
                                    calcultrois.chiffre2.Text = chiffre2g
                                End If
                                calcultrois.signe1.Text = ":"
                            End If
                        End If

                    End If
                End If

                ' The second line comes from the neighbour further left: chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcultrois.chiffre3.Text = chiffre3d
                        calcultrois.chiffre4.Text = chiffre1g
                        calcultrois.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcultrois.chiffre3.Text = chiffre3d
                                calcultrois.chiffre4.Text = chiffre1g
                            Else
                                calcultrois.chiffre3.Text = chiffre1g
                                calcultrois.chiffre4.Text = chiffre3d
                            End If
                            calcultrois.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcultrois.chiffre3.Text = chiffre3d
                                    calcultrois.chiffre4.Text = chiffre1g
                                Else
                                    calcultrois.chiffre3.Text = chiffre1g
                                    calcultrois.chiffre4.Text = chiffre3d
                                End If
                                calcultrois.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcultrois.chiffre3.Text = chiffre3d
                                        calcultrois.chiffre4.Text = chiffre1g
                                    Else
                                        calcultrois.chiffre3.Text = chiffre1g
                                        calcultrois.chiffre4.Text = chiffre3d
                                    End If
                                    calcultrois.signe2.Text = ":"
                                End If
                            End If

                        End If
                    End If
                End If
                ' The third line pairs chiffre4b with chiffre1h, as in the right-hand window.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcultrois.chiffre5.Text = chiffre4b
                        calcultrois.chiffre6.Text = chiffre1h
                        calcultrois.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcultrois.chiffre5.Text = chiffre4b
                                calcultrois.chiffre6.Text = chiffre1h
                            Else
                                calcultrois.chiffre5.Text = chiffre1h
                                calcultrois.chiffre6.Text = chiffre4b
                            End If
                            calcultrois.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcultrois.chiffre5.Text = chiffre4b
                                    calcultrois.chiffre6.Text = chiffre1h
                                Else
                                    calcultrois.chiffre5.Text = chiffre1h
                                    calcultrois.chiffre6.Text = chiffre4b
                                End If
                                calcultrois.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calcultrois.chiffre5.Text = chiffre4b
                                        calcultrois.chiffre6.Text = chiffre1h
                                    Else
                                        calcultrois.chiffre5.Text = chiffre1h
                                        calcultrois.chiffre6.Text = chiffre4b
                                    End If
                                    calcultrois.signe3.Text = ":"
                                End If
                            End If

                        End If
                    End If
                End If

                ' Unmatched lines of this window are blocked with "/" in the same way, and their
                ' result boxes are disabled.
                If trd2 = 0 Then
                    calcultrois.chiffre3.Text = "/"    ' blocage non résultat
                    calcultrois.chiffre4.Text = "/"
                    calcultrois.resultat2.Text = "/"
                    calcultrois.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcultrois.chiffre5.Text = "/"    ' blocage non résultat
                    calcultrois.chiffre6.Text = "/"
                    calcultrois.resultat3.Text = "/"
                    calcultrois.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcultrois.total.Text = "/"
                    calcultrois.total.Enabled = False
                End If

                ' The same marking is applied here only for matched lines.
                If chiffremultiple = 1 Then
                    calcultrois.m1.Text = nombrechiffre & " " & "x"
                    calcultrois.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcultrois.m3.Text = nombrechiffre & " " & "x"
                        calcultrois.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcultrois.m5.Text = nombrechiffre & " " & "x"
                        calcultrois.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If

        End If
        ' The third placement runs only when neither side placement snapped. It puts the piece 53
        ' pixels below a neighbour.
        If trg1 = 0 And trg2 = 0 Then


            '  position centrale et sud
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle2_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The neighbour above the dropped piece touches it with its b
                                ' side, so only code 3 or 4 fits.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: neighbour at Left 100, Top 200; a drop at Left 104, Top
                                ' 258 gives 258 − 200 − 53 = 5 and 104 − 100 = 4, so the piece
                                ' snaps to Left 100, Top 253.
                                If triangle2_2.Top - ctrl.Top - 53 <= 10 And triangle2_2.Top - ctrl.Top - 53 >= -10 And triangle2_2.Left - ctrl.Left <= 10 And triangle2_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle2_2.Top = ctrl.Top + 53
                                        triangle2_2.Left = ctrl.Left
                                        triangle2_2.Enabled = False
                                        ' trg3 alone records this placement; no side flag like
                                        ' gauche is set.
                                        trg3 = 1
                                    Else
                                        triangle2_2.Top = triangle2_1.Top
                                        triangle2_2.Left = triangle2_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            '  position trd1

            If trg3 = 1 Then
                '  position trd1
                For c = 1 To 61
                    ' This looks for a neighbour exactly 30 pixels to the left at the same Top,
                    ' read on its d side, and fills chiffre3d as the left-hand placement does.
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle2_2.Left - 30 = ctrl2.Left And triangle2_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle2_2.Top = triangle2_1.Top
                                            triangle2_2.Left = triangle2_1.Left
                                            triangle2_2.Enabled = True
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
                '  position trh1
                For f = 1 To 61
                    ' In this placement the third line comes from a right-hand neighbour (Left +
                    ' 30, same Top, g side) rather than one above, and its value goes into
                    ' chiffre4g.
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Example: with the piece at Left 100, Top 253, a neighbour at
                                    ' Left 130, Top 253 matches.
                                    If triangle2_2.Left + 30 = ctrl3.Left And triangle2_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle2_2.Top = triangle2_1.Top
                                            triangle2_2.Left = triangle2_1.Left
                                            triangle2_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '   Enabled de l'image
            For h = 1 To 61
                ' The overlap scan runs again at the new position below the neighbour, with the
                ' same rule and the same name exclusion.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_2.Top = ctrl4.Top And triangle2_2.Left = ctrl4.Left And ctrl4.Name <> "triangle2_2" Then
                                    triangle2_2.Enabled = True
                                    triangle2_2.Top = triangle2_1.Top
                                    triangle2_2.Left = triangle2_1.Left
                                    triangle2_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            'formulation
            If trg3 = 1 Then
                ' The first line pairs the upper neighbour's chiffre2b with chiffre1h.
                calculquatre = New calculseul
                calculquatre.Show()
                If operation = 1 Then
                    calculquatre.chiffre1.Text = chiffre2b
                    calculquatre.chiffre2.Text = chiffre1h
                    calculquatre.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calculquatre.chiffre1.Text = chiffre2b
                            calculquatre.chiffre2.Text = chiffre1h
                        Else
                            calculquatre.chiffre1.Text = chiffre1h
                            calculquatre.chiffre2.Text = chiffre2b
                        End If
                        calculquatre.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculquatre.chiffre1.Text = chiffre2b
                                calculquatre.chiffre2.Text = chiffre1h
                            Else
                                calculquatre.chiffre1.Text = chiffre1h
                                calculquatre.chiffre2.Text = chiffre2b
                            End If
                            calculquatre.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculquatre.chiffre1.Text = chiffre2b
                                    calculquatre.chiffre2.Text = chiffre1h
                                Else
                                    calculquatre.chiffre1.Text = chiffre1h
                                    calculquatre.chiffre2.Text = chiffre2b
                                End If
                                calculquatre.signe1.Text = ":"
                            End If
                        End If

                    End If
                End If

                ' The second line pairs chiffre3d from the left-hand neighbour with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculquatre.chiffre3.Text = chiffre3d
                        calculquatre.chiffre4.Text = chiffre1g
                        calculquatre.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculquatre.chiffre3.Text = chiffre3d
                                calculquatre.chiffre4.Text = chiffre1g
                            Else
                                calculquatre.chiffre3.Text = chiffre1g
                                calculquatre.chiffre4.Text = chiffre3d
                            End If
                            calculquatre.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculquatre.chiffre3.Text = chiffre3d
                                    calculquatre.chiffre4.Text = chiffre1g
                                Else
                                    calculquatre.chiffre3.Text = chiffre1g
                                    calculquatre.chiffre4.Text = chiffre3d
                                End If
                                calculquatre.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculquatre.chiffre3.Text = chiffre3d
                                        calculquatre.chiffre4.Text = chiffre1g
                                    Else
                                        calculquatre.chiffre3.Text = chiffre1g
                                        calculquatre.chiffre4.Text = chiffre3d
                                    End If
                                    calculquatre.signe2.Text = ":"
                                End If
                            End If

                        End If
                    End If
                End If
                ' The third line pairs chiffre4g from the right-hand neighbour with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculquatre.chiffre5.Text = chiffre4g
                        calculquatre.chiffre6.Text = chiffre1d
                        calculquatre.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calculquatre.chiffre5.Text = chiffre4g
                                calculquatre.chiffre6.Text = chiffre1d
                            Else
                                calculquatre.chiffre5.Text = chiffre1d
                                calculquatre.chiffre6.Text = chiffre4g
                            End If
                            calculquatre.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculquatre.chiffre5.Text = chiffre4g
                                    calculquatre.chiffre6.Text = chiffre1d
                                Else
                                    calculquatre.chiffre5.Text = chiffre1d
                                    calculquatre.chiffre6.Text = chiffre4g
                                End If
                                calculquatre.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calculquatre.chiffre5.Text = chiffre4g
                                        calculquatre.chiffre6.Text = chiffre1d
                                    Else
                                        calculquatre.chiffre5.Text = chiffre1d
                                        calculquatre.chiffre6.Text = chiffre4g
                                    End If
                                    calculquatre.signe3.Text = ":"
                                End If
                            End If

                        End If
                    End If
                End If


                ' Sides that did not match are blocked with "/" and their result boxes are
                ' disabled.
                If trd3 = 0 Then
                    calculquatre.chiffre3.Text = "/"    ' blocage non résultat
                    calculquatre.chiffre4.Text = "/"
                    calculquatre.resultat2.Text = "/"
                    calculquatre.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculquatre.chiffre5.Text = "/"    ' blocage non résultat
                    calculquatre.chiffre6.Text = "/"
                    calculquatre.resultat3.Text = "/"
                    calculquatre.resultat3.Enabled = False
                End If

                ' The total is disabled only when neither side neighbour matched.
                If trd3 = 0 And trh3 = 0 Then
                    calculquatre.total.Text = "/"
                    calculquatre.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculquatre.m1.Text = nombrechiffre & " " & "x"
                    calculquatre.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calculquatre.m3.Text = nombrechiffre & " " & "x"
                        calculquatre.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calculquatre.m5.Text = nombrechiffre & " " & "x"
                        calculquatre.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' Nothing snapped, either because no disabled odd-suffixed control was in range or because
        ' the drop was at or below the socle1 limit. The piece returns to triangle2_1's spot; it
        ' is not re-enabled because nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_2.Top = triangle2_1.Top
            triangle2_2.Left = triangle2_1.Left
        End If
        'compteur
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Every rejection leaves through Exit Sub before this point, so only drops that passed
            ' all checks increase compteurtriangle and update compteur.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
