' Handles the mouse release of the triangle9_6 piece on Panel1. It tries to snap the piece next to
' a piece that is already disabled (placed), checks the colour keys and numbers of the neighbours
' it then touches, and on success opens a calculseul form filled with the resulting calculations.
' Three placement attempts run in order: one step right of an anchor, one step left of it, then 53
' px below it. Each attempt runs only if the earlier ones did not snap, and each records its
' outcome in the shared trg/trd/trh fields that are zeroed at the start. A colour mismatch or an
' exact overlap with a placed even-suffix piece sends triangle9_6 to triangle9_1's current
' position and ends the handler early. couleur and chiffred/chiffreg/chiffreb are read right after
' couleur_triangle() and chiffrage() run with the couleur1 and chiffre keys built here.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release of triangle9_6. Button 2 swaps the piece out and returns.
    ''' Button 1 also clears _mouseDown. Any other button value skips both and goes straight to the
    ''' placement checks. All results go through class fields (trg1..trh3, the chiffre values,
    ''' couleur, mul, compteurtriangle), so they stay set after the handler returns.
    ''' </summary>
    Private Sub triangle9_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_6.MouseUpEvent
        ' Right button: hide this piece and show triangle9_1 in front in its place. The position
        ' checks below do not run on triangle9_6.
        If e.button = 2 Then
            triangle9_6.Visible = False
            triangle9_1.Visible = True
            triangle9_1.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only the left button clears the flag; the placement checks below still run for any
            ' button other than 2.
            _mouseDown = False
        End If

        ' The nine flags are class fields, so they still hold the previous drop's outcome until
        ' zeroed here. Without this reset, an earlier successful snap would make the chained
        ' neighbour checks, the result form and the counter run for this drop. The suffix 1, 2 or
        ' 3 is the attempt (right-of, left-of, below); trg marks the snap itself, while trd and
        ' trh mark the two extra neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own three numbers: 4 on its g side, 5 on its d side, 9 on its h
        ' side. Each neighbour's number is later paired with one of them. For example, a right-of
        ' snap pairs the anchor's d value with chiffre1g = 4 in the first row.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1h = 9
        '----------------------------------------------------------------------------------
        '//haut\\
        For a = 1 To 61
            ' Builds every name from triangle1_1 to triangle61_5 with an odd suffix (1, 3, 5), 183
            ' names in all, and compares each against every control in Panel1. A name with no
            ' matching control simply matches nothing. triangle9_6 has an even suffix, so this
            ' scan never treats the piece as its own anchor.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as anchors, and only while triangle9_6 sits
                        ' higher than socle1.Top minus one piece height (triangle1_1.Height). A
                        ' drop on or too near the base skips every anchor in this pass.
                        If ctrl.Enabled = False And triangle9_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so for
                            ' triangle3_5 couleur1 becomes "coul3_5d"; the d suffix selects the
                            ' anchor's d-side key. couleur_triangle() runs for every disabled
                            ' anchor, before the distance test, and couleur is read only after it
                            ' returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the piece's corner must lie within 10 px, inclusive, of
                            ' (ctrl.Left + 30, ctrl.Top), one 30 px step to the right of the
                            ' anchor. Example: an anchor at Left 100, Top 200 and the piece at
                            ' Left 125, Top 205 give -5 and 5, so it snaps. Left 141 would give 11
                            ' and be ignored.
                            If triangle9_6.Top - ctrl.Top <= 10 And triangle9_6.Top - ctrl.Top >= -10 And triangle9_6.Left - (ctrl.Left + 30) <= 10 And triangle9_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour values 2 and 4 are accepted on this side. Any other value
                                ' inside the snap window counts as a refusal, even if another
                                ' anchor could still match.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage() runs with the same key that passed the colour
                                    ' check. Its chiffred value becomes chiffre2d, the anchor's
                                    ' number for the first calculation row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece is moved to the exact offset rather than left
                                    ' where it was dropped, so the neighbour tests below can use
                                    ' exact equality. Disabling it puts it in the same state this
                                    ' handler looks for in anchors. The loops do not stop at a
                                    ' match, so a later anchor in range repeats this step with its
                                    ' own values.
                                    triangle9_6.Top = ctrl.Top
                                    triangle9_6.Left = ctrl.Left + 30
                                    triangle9_6.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Colour mismatch: the piece goes to triangle9_1's current
                                    ' position and the handler ends. No later attempt, overlap
                                    ' check, result form or counter change happens for this drop.
                                    triangle9_6.Top = triangle9_1.Top
                                    triangle9_6.Left = triangle9_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        '//gauche\\
        If trg1 = 1 Then
            ' Runs only after a right-of snap. It looks for a second disabled odd-suffix piece
            ' exactly one 30 px step further right on the same Top. Exact equality works here
            ' because the snap set whole offsets from a placed piece.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g key is that neighbour's g-side colour, the side facing
                                ' triangle9_6's d side; values 1 and 4 are accepted.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle9_6.Left + 30 = ctrl2.Left And triangle9_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's number is kept in chiffre3g and paired
                                        ' with this piece's chiffre1d (5) in the second
                                        ' calculation row.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A mismatch with a neighbour happens after the snap has
                                        ' already disabled the piece. So the piece is re-enabled
                                        ' as well as sent back to triangle9_1's position before
                                        ' the handler ends.
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        triangle9_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        '//droite\\
        If trg1 = 1 Then
            ' Looks for a disabled odd-suffix piece exactly 53 px above with the same Left, using
            ' its b key. 53 px is the same vertical step that the below-snap attempt further down
            ' adds to an anchor's Top.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle9_6.Top - 53 = ctrl3.Top And triangle9_6.Left = ctrl3.Left Then
                                    ' Values 3 and 4 are accepted. The number found goes to
                                    ' chiffre4b and is paired with chiffre1h (9) in the third row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        triangle9_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '//bas\\
        For h = 1 To 61
            ' Overlap check over even-suffix names (2, 4, 6). triangle9_6 is one of them, and
            ' after a snap it is disabled, so its own name is excluded; otherwise it would always
            ' match itself. Only an exact Top and Left match counts. The check also runs when
            ' nothing snapped, and then it compares the piece's dropped position.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            Dim tenabled As Boolean
                            tenabled = triangle9_6.Top = ctrl4.Top And triangle9_6.Left = ctrl4.Left And ctrl4.Name <> "triangle9_6"
                            If tenabled Then
                                ' An overlap sends the piece back to triangle9_1's position and
                                ' re-enables it. The handler ends before any result form is opened
                                ' or the counter changes.
                                triangle9_6.Enabled = True
                                triangle9_6.Top = triangle9_1.Top
                                triangle9_6.Left = triangle9_1.Left
                                triangle9_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '//-----------------------//
        '//   Création de l'image \\
        '//-----------------------//
        '//résultat triangle aidé\\
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful snap of this attempt,
            ' and its labels are filled only after Show(). Nothing in this handler closes forms
            ' left open by earlier drops.
            Dim Imagecalculseul As New calculseul
            Imagecalculseul.Show()
            '//-----------------------//
            '//   calcul du haut    \\
            '//-----------------------//
            If operation = 1 Then
                Imagecalculseul.chiffre1.Text = chiffre2d
                Imagecalculseul.chiffre2.Text = chiffre1g
                Imagecalculseul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction and division put the larger number first. Example: chiffre2d = 3 and
                ' chiffre1g = 4 give "4 - 3". Equal values take the Else branch, which shows the
                ' same pair either way.
                If chiffre2d > chiffre1g Then
                    Imagecalculseul.chiffre1.Text = chiffre2d
                    Imagecalculseul.chiffre2.Text = chiffre1g
                Else
                    Imagecalculseul.chiffre1.Text = chiffre1g
                    Imagecalculseul.chiffre2.Text = chiffre2d
                End If
                Imagecalculseul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Multiplication order is random. Rnd() is below 1, so Int(2 * Rnd() + 1) is 1 or
                ' 2, each about half the time, and 2 puts this piece's own number first.
                ' Randomize() reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    Imagecalculseul.chiffre1.Text = chiffre2d
                    Imagecalculseul.chiffre2.Text = chiffre1g
                Else
                    Imagecalculseul.chiffre1.Text = chiffre1g
                    Imagecalculseul.chiffre2.Text = chiffre2d
                End If
                Imagecalculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so the first operand is
                ' never the smaller of the two.
                If chiffre2d > chiffre1g Then
                    Imagecalculseul.chiffre1.Text = chiffre2d
                    Imagecalculseul.chiffre2.Text = chiffre1g
                Else
                    Imagecalculseul.chiffre1.Text = chiffre1g
                    Imagecalculseul.chiffre2.Text = chiffre2d
                End If
                Imagecalculseul.signe1.Text = ":"
            End If
            '//-----------------------//
            '//   calcul de droite  \\
            '//-----------------------//
            If trd1 = 1 Then
                ' The second row is filled only when the right-hand neighbour was found. It pairs
                ' chiffre3g with chiffre1d under the same four-way sign and order rules as the
                ' first row.
                If operation = 1 Then
                    Imagecalculseul.chiffre3.Text = chiffre3g
                    Imagecalculseul.chiffre4.Text = chiffre1d
                    Imagecalculseul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        Imagecalculseul.chiffre3.Text = chiffre3g
                        Imagecalculseul.chiffre4.Text = chiffre1d
                    Else
                        Imagecalculseul.chiffre3.Text = chiffre1d
                        Imagecalculseul.chiffre4.Text = chiffre3g
                    End If
                    Imagecalculseul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Imagecalculseul.chiffre3.Text = chiffre3g
                        Imagecalculseul.chiffre4.Text = chiffre1d
                    Else
                        Imagecalculseul.chiffre3.Text = chiffre1d
                        Imagecalculseul.chiffre4.Text = chiffre3g
                    End If
                    Imagecalculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Imagecalculseul.chiffre3.Text = chiffre3g
                        Imagecalculseul.chiffre4.Text = chiffre1d
                    Else
                        Imagecalculseul.chiffre3.Text = chiffre1d
                        Imagecalculseul.chiffre4.Text = chiffre3g
                    End If
                    Imagecalculseul.signe2.Text = ":"
                End If
            End If
            '//-----------------------//
            '//   calcul du bas     \\
            '//-----------------------//
            If trh1 = 1 Then
                ' The third row pairs the neighbour above (chiffre4b) with this piece's chiffre1h,
                ' again only if that neighbour was found.
                If operation = 1 Then
                    Imagecalculseul.chiffre5.Text = chiffre4b
                    Imagecalculseul.chiffre6.Text = chiffre1h
                    Imagecalculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        Imagecalculseul.chiffre5.Text = chiffre4b
                        Imagecalculseul.chiffre6.Text = chiffre1h
                    Else
                        Imagecalculseul.chiffre5.Text = chiffre1h
                        Imagecalculseul.chiffre6.Text = chiffre4b
                    End If
                    Imagecalculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Imagecalculseul.chiffre5.Text = chiffre4b
                        Imagecalculseul.chiffre6.Text = chiffre1h
                    Else
                        Imagecalculseul.chiffre5.Text = chiffre1h
                        Imagecalculseul.chiffre6.Text = chiffre4b
                    End If
                    Imagecalculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        Imagecalculseul.chiffre5.Text = chiffre4b
                        Imagecalculseul.chiffre6.Text = chiffre1h
                    Else
                        Imagecalculseul.chiffre5.Text = chiffre1h
                        Imagecalculseul.chiffre6.Text = chiffre4b
                    End If
                    Imagecalculseul.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour blanks its row with "/" and disables its result field. total is
            ' disabled only when both extra rows are missing, so a single snap with no extra
            ' neighbour leaves just the first row and no total field to fill.
            If trd1 = 0 Then
                Imagecalculseul.chiffre3.Text = "/"
                Imagecalculseul.chiffre4.Text = "/"
                Imagecalculseul.resultat2.Text = "/"
                Imagecalculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                Imagecalculseul.chiffre5.Text = "/"
                Imagecalculseul.chiffre6.Text = "/"
                Imagecalculseul.resultat3.Text = "/"
                Imagecalculseul.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                Imagecalculseul.total.Text = "/"
                Imagecalculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets the label nombrechiffre followed
            ' by " x". m1 and m2 are always set, while m3..m6 are set only for rows that have a
            ' neighbour.
            If chiffremultiple = 1 Then
                Imagecalculseul.m1.Text = nombrechiffre & " x"
                Imagecalculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    Imagecalculseul.m3.Text = nombrechiffre & " x"
                    Imagecalculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    Imagecalculseul.m5.Text = nombrechiffre & " x"
                    Imagecalculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '//résultat villo aidé\\
        If trg1 = 0 Then

            'gauche
            For a = 1 To 61
                ' Second attempt, run only when the right-of snap failed. It uses the same
                ' odd-suffix scan and base limit, but the window is centred one 30 px step left of
                ' an anchor, uses the anchor's g key and accepts values 1 or 4. Example: an anchor
                ' at Left 100 and the piece at Left 78 give 78 - 70 = 8, so the piece snaps to
                ' Left 70.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle9_6.Top - ctrl.Top <= 10 And triangle9_6.Top - ctrl.Top >= -10 And triangle9_6.Left - (ctrl.Left - 30) <= 10 And triangle9_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g feeds the first row, paired with chiffre1d
                                        ' (5). gauche is set to 1 only here and is not cleared at
                                        ' the start of this handler.
                                        chiffre2g = chiffreg
                                        triangle9_6.Top = ctrl.Top
                                        triangle9_6.Left = ctrl.Left - 30
                                        triangle9_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A mismatch returns the piece to triangle9_1's position
                                        ' and ends the handler, as in the first attempt.
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next '//droite\\
            If trg2 = 1 Then
                ' With the piece left of its anchor, the further neighbour is a disabled piece at
                ' exactly Left - 30 on the same Top. It uses that piece's d key and accepts values
                ' 2 or 4, and its number goes to chiffre3d, paired with chiffre1g (4).
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle9_6.Left - 30 = ctrl2.Left And triangle9_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Re-enabled before moving back because the snap above
                                            ' disabled the piece.
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            '// bas \\
            If trg2 = 1 Then
                ' Same above-neighbour test as the first attempt: 53 px higher, same Left, b key,
                ' values 3 or 4. The result lands in chiffre4b, the same field the first attempt
                ' uses.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle9_6.Top - 53 = ctrl3.Top And triangle9_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '//bas\\
            For h = 1 To 61
                ' Same exact-position overlap check with the piece's own name excluded; it runs
                ' whether or not this attempt snapped.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                Dim tenabled As Boolean
                                tenabled = triangle9_6.Top = ctrl4.Top And triangle9_6.Left = ctrl4.Left And ctrl4.Name <> "triangle9_6"
                                If tenabled Then
                                    triangle9_6.Enabled = True
                                    triangle9_6.Top = triangle9_1.Top
                                    triangle9_6.Left = triangle9_1.Left
                                    triangle9_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'Image_villo
            If trg2 = 1 Then
                ' Result form for the left-of snap. Its rows pair chiffre2g with chiffre1d,
                ' chiffre3d with chiffre1g, and chiffre4b with chiffre1h, under the same sign and
                ' ordering rules as the first form.
                Dim Imagecalculseul As New calculseul
                Imagecalculseul.Show()

                '//-----------------------//
                '//   calcul du haut    \\
                '//-----------------------//
                If operation = 1 Then
                    Imagecalculseul.chiffre1.Text = chiffre2g
                    Imagecalculseul.chiffre2.Text = chiffre1d
                    Imagecalculseul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger-first ordering for subtraction, e.g. chiffre2g = 7 and chiffre1d = 5
                    ' give "7 - 5".
                    If chiffre2g > chiffre1d Then
                        Imagecalculseul.chiffre1.Text = chiffre2g
                        Imagecalculseul.chiffre2.Text = chiffre1d
                    Else
                        Imagecalculseul.chiffre1.Text = chiffre1d
                        Imagecalculseul.chiffre2.Text = chiffre2g
                    End If
                    Imagecalculseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Same 1-or-2 draw as above; 2 puts this piece's chiffre1d first.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Imagecalculseul.chiffre1.Text = chiffre2g
                        Imagecalculseul.chiffre2.Text = chiffre1d
                    Else
                        Imagecalculseul.chiffre1.Text = chiffre1d
                        Imagecalculseul.chiffre2.Text = chiffre2g
                    End If
                    Imagecalculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Imagecalculseul.chiffre1.Text = chiffre2g
                        Imagecalculseul.chiffre2.Text = chiffre1d
                    Else
                        Imagecalculseul.chiffre1.Text = chiffre1d
                        Imagecalculseul.chiffre2.Text = chiffre2g
                    End If
                    Imagecalculseul.signe1.Text = ":"
                End If

                '//-----------------------//
                '//   calcul de droite  \\
                '//-----------------------//
                If trd2 = 1 Then
                    If operation = 1 Then
                        Imagecalculseul.chiffre3.Text = chiffre3d
                        Imagecalculseul.chiffre4.Text = chiffre1g
                        Imagecalculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' The second row compares the left neighbour's chiffre3d with this piece's
                        ' chiffre1g for the larger-first order.
                        If chiffre3d > chiffre1g Then
                            Imagecalculseul.chiffre3.Text = chiffre3d
                            Imagecalculseul.chiffre4.Text = chiffre1g
                        Else
                            Imagecalculseul.chiffre3.Text = chiffre1g
                            Imagecalculseul.chiffre4.Text = chiffre3d
                        End If
                        Imagecalculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Imagecalculseul.chiffre3.Text = chiffre3d
                            Imagecalculseul.chiffre4.Text = chiffre1g
                        Else
                            Imagecalculseul.chiffre3.Text = chiffre1g
                            Imagecalculseul.chiffre4.Text = chiffre3d
                        End If
                        Imagecalculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Imagecalculseul.chiffre3.Text = chiffre3d
                            Imagecalculseul.chiffre4.Text = chiffre1g
                        Else
                            Imagecalculseul.chiffre3.Text = chiffre1g
                            Imagecalculseul.chiffre4.Text = chiffre3d
                        End If
                        Imagecalculseul.signe2.Text = ":"
                    End If
                End If

                '//-----------------------//
                '//   calcul du bas     \\
                '//-----------------------//
                If trh2 = 1 Then
                    ' The third row is filled only when the piece above was found (trh2).
                    If operation = 1 Then
                        Imagecalculseul.chiffre5.Text = chiffre4b
                        Imagecalculseul.chiffre6.Text = chiffre1h
                        Imagecalculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            Imagecalculseul.chiffre5.Text = chiffre4b
                            Imagecalculseul.chiffre6.Text = chiffre1h
                        Else
                            Imagecalculseul.chiffre5.Text = chiffre1h
                            Imagecalculseul.chiffre6.Text = chiffre4b
                        End If
                        Imagecalculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Imagecalculseul.chiffre5.Text = chiffre4b
                            Imagecalculseul.chiffre6.Text = chiffre1h
                        Else
                            Imagecalculseul.chiffre5.Text = chiffre1h
                            Imagecalculseul.chiffre6.Text = chiffre4b
                        End If
                        Imagecalculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            Imagecalculseul.chiffre5.Text = chiffre4b
                            Imagecalculseul.chiffre6.Text = chiffre1h
                        Else
                            Imagecalculseul.chiffre5.Text = chiffre1h
                            Imagecalculseul.chiffre6.Text = chiffre4b
                        End If
                        Imagecalculseul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and disabled exactly as in the first form,
                ' driven here by trd2 and trh2.
                If trd2 = 0 Then
                    Imagecalculseul.chiffre3.Text = "/"
                    Imagecalculseul.chiffre4.Text = "/"
                    Imagecalculseul.resultat2.Text = "/"
                    Imagecalculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    Imagecalculseul.chiffre5.Text = "/"
                    Imagecalculseul.chiffre6.Text = "/"
                    Imagecalculseul.resultat3.Text = "/"
                    Imagecalculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then

                    Imagecalculseul.total.Text = "/"
                    Imagecalculseul.total.Enabled = False
                End If

                ' Operand labels follow the same rule, keyed on this attempt's flags.
                If chiffremultiple = 1 Then
                    Imagecalculseul.m1.Text = nombrechiffre & " x"
                    Imagecalculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        Imagecalculseul.m3.Text = nombrechiffre & " x"
                        Imagecalculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        Imagecalculseul.m5.Text = nombrechiffre & " x"
                        Imagecalculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '//resultat original\\
        If trg1 = 0 And trg2 = 0 Then
            'haut
            For a = 1 To 61
                ' Third attempt, run only when neither side snap worked. The window is centred 53
                ' px below an anchor at the same Left, uses the anchor's b key and accepts values
                ' 3 or 4. Example: an anchor at Top 200, Left 100 and the piece at Top 260, Left
                ' 95 give 260 - 200 - 53 = 7 and -5, so the piece snaps to Top 253, Left 100.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle9_6.Top - ctrl.Top - 53 <= 10 And triangle9_6.Top - ctrl.Top - 53 >= -10 And triangle9_6.Left - ctrl.Left <= 10 And triangle9_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b feeds the first row, paired with chiffre1h
                                        ' (9).
                                        chiffre2b = chiffreb
                                        triangle9_6.Top = ctrl.Top + 53
                                        triangle9_6.Left = ctrl.Left
                                        triangle9_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '//gauche\\
            If trg3 = 1 Then
                ' With the piece below its anchor, the left neighbour is a disabled piece at
                ' exactly Left - 30 on the same Top. It uses that piece's d key, accepts values 2
                ' or 4, and its number goes to chiffre3d, paired with chiffre1g (4).
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle9_6.Left - 30 = ctrl2.Left And triangle9_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '//droite\\
            If trg3 = 1 Then
                ' The right neighbour is a disabled piece at exactly Left + 30 on the same Top. It
                ' uses that piece's g key, accepts values 1 or 4, and its number goes to
                ' chiffre4g, paired with chiffre1d (5) in the third row.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle9_6.Left + 30 = ctrl3.Left And triangle9_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            '//bas\\
            For h = 1 To 61
                ' Overlap check once more, still excluding the piece's own name; an exact match
                ' cancels the drop before any form opens.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                Dim tenabled As Boolean
                                tenabled = triangle9_6.Top = ctrl4.Top And triangle9_6.Left = ctrl4.Left And ctrl4.Name <> "triangle9_6"
                                If tenabled Then
                                    triangle9_6.Enabled = True
                                    triangle9_6.Top = triangle9_1.Top
                                    triangle9_6.Left = triangle9_1.Left
                                    triangle9_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '//-----------------------//
            '//   Création de l'image \\
            '//-----------------------//
            '//résultat triangle aidé\\
            If trg3 = 1 Then
                ' Result form for the below snap. Its rows pair chiffre2b with chiffre1h,
                ' chiffre3d with chiffre1g, and chiffre4g with chiffre1d.
                Dim Imagecalculseul As New calculseul
                Imagecalculseul.Show()
                '//-----------------------//
                '//   calcul du haut    \\
                '//-----------------------//
                If operation = 1 Then
                    Imagecalculseul.chiffre1.Text = chiffre2b
                    Imagecalculseul.chiffre2.Text = chiffre1h
                    Imagecalculseul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger-first ordering, e.g. chiffre2b = 12 and chiffre1h = 9 give "12 - 9";
                    ' with chiffre2b = 9 the Else branch shows "9 - 9".
                    If chiffre2b > chiffre1h Then
                        Imagecalculseul.chiffre1.Text = chiffre2b
                        Imagecalculseul.chiffre2.Text = chiffre1h
                    Else
                        Imagecalculseul.chiffre1.Text = chiffre1h
                        Imagecalculseul.chiffre2.Text = chiffre2b
                    End If
                    Imagecalculseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Imagecalculseul.chiffre1.Text = chiffre2b
                        Imagecalculseul.chiffre2.Text = chiffre1h
                    Else
                        Imagecalculseul.chiffre1.Text = chiffre1h
                        Imagecalculseul.chiffre2.Text = chiffre2b
                    End If
                    Imagecalculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        Imagecalculseul.chiffre1.Text = chiffre2b
                        Imagecalculseul.chiffre2.Text = chiffre1h
                    Else
                        Imagecalculseul.chiffre1.Text = chiffre1h
                        Imagecalculseul.chiffre2.Text = chiffre2b
                    End If
                    Imagecalculseul.signe1.Text = ":"
                End If
                '//-----------------------//
                '//   calcul de droite  \\
                '//-----------------------//
                If trd3 = 1 Then
                    If operation = 1 Then
                        Imagecalculseul.chiffre3.Text = chiffre3d
                        Imagecalculseul.chiffre4.Text = chiffre1g
                        Imagecalculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' The second row compares chiffre3d against chiffre1g for the larger-first
                        ' order.
                        If chiffre3d > chiffre1g Then
                            Imagecalculseul.chiffre3.Text = chiffre3d
                            Imagecalculseul.chiffre4.Text = chiffre1g
                        Else
                            Imagecalculseul.chiffre3.Text = chiffre1g
                            Imagecalculseul.chiffre4.Text = chiffre3d
                        End If
                        Imagecalculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Imagecalculseul.chiffre3.Text = chiffre3d
                            Imagecalculseul.chiffre4.Text = chiffre1g
                        Else
                            Imagecalculseul.chiffre3.Text = chiffre1g
                            Imagecalculseul.chiffre4.Text = chiffre3d
                        End If
                        Imagecalculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Imagecalculseul.chiffre3.Text = chiffre3d
                            Imagecalculseul.chiffre4.Text = chiffre1g
                        Else
                            Imagecalculseul.chiffre3.Text = chiffre1g
                            Imagecalculseul.chiffre4.Text = chiffre3d
                        End If
                        Imagecalculseul.signe2.Text = ":"
                    End If
                End If

                '//-----------------------//
                '//   calcul du bas     \\
                '//-----------------------//
                If trh3 = 1 Then
                    If operation = 1 Then
                        Imagecalculseul.chiffre5.Text = chiffre4g
                        Imagecalculseul.chiffre6.Text = chiffre1d
                        Imagecalculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' The third row compares chiffre4g against chiffre1d; it is filled only
                        ' when trh3 is 1.
                        If chiffre4g > chiffre1d Then
                            Imagecalculseul.chiffre5.Text = chiffre4g
                            Imagecalculseul.chiffre6.Text = chiffre1d
                        Else
                            Imagecalculseul.chiffre5.Text = chiffre1d
                            Imagecalculseul.chiffre6.Text = chiffre4g
                        End If
                        Imagecalculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Imagecalculseul.chiffre5.Text = chiffre4g
                            Imagecalculseul.chiffre6.Text = chiffre1d
                        Else
                            Imagecalculseul.chiffre5.Text = chiffre1d
                            Imagecalculseul.chiffre6.Text = chiffre4g
                        End If
                        Imagecalculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            Imagecalculseul.chiffre5.Text = chiffre4g
                            Imagecalculseul.chiffre6.Text = chiffre1d
                        Else
                            Imagecalculseul.chiffre5.Text = chiffre1d
                            Imagecalculseul.chiffre6.Text = chiffre4g
                        End If
                        Imagecalculseul.signe3.Text = ":"
                    End If
                End If
                ' Missing neighbours for this attempt are blanked and disabled from trd3 and trh3,
                ' and total is disabled only when both are missing.
                If trd3 = 0 Then
                    Imagecalculseul.chiffre3.Text = "/"
                    Imagecalculseul.chiffre4.Text = "/"
                    Imagecalculseul.resultat2.Text = "/"
                    Imagecalculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    Imagecalculseul.chiffre5.Text = "/"
                    Imagecalculseul.chiffre6.Text = "/"
                    Imagecalculseul.resultat3.Text = "/"
                    Imagecalculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    Imagecalculseul.total.Text = "/"
                    Imagecalculseul.total.Enabled = False
                End If

                ' Operand labels are set on the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    Imagecalculseul.m1.Text = nombrechiffre & " x"
                    Imagecalculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        Imagecalculseul.m3.Text = nombrechiffre & " x"
                        Imagecalculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        Imagecalculseul.m5.Text = nombrechiffre & " x"
                        Imagecalculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' No attempt snapped, and nothing ended the handler earlier. The piece goes back to
        ' triangle9_1's position, and its Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_6.Top = triangle9_1.Top
            triangle9_6.Left = triangle9_1.Left
        End If

        ' Any snap counts as one placed piece: compteurtriangle goes up by one, and its value is
        ' shown in compteur through an implicit conversion to text. The failure paths all exit
        ' before this point, so only a drop that got a result form reaches the counter.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
