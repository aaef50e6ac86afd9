' Handles a mouse release on the draggable triangle49_4 picture. A right click swaps it for
' triangle49_5. A left release tries to lock it beside a triangle already placed in Panel1, a
' placed triangle being one whose Enabled is False, and on success opens a calculseul window
' showing the arithmetic problems formed by the sides that touch. For each candidate it builds a
' "coul" key from the control's name, calls couleur_triangle() and chiffrage(), and reads back
' couleur and the chiffre variables. Three anchor positions are tried in order (30 px right of a
' placed triangle, 30 px left of one, 53 px below one), and each later attempt runs only when the
' earlier ones found nothing. A colour mismatch or an overlap sends the piece back to
' triangle49_1's position, while a successful drop increments compteurtriangle.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over triangle49_4; e.button carries the released button, tested
    ''' as 2 for right and 1 for left.
    ''' </summary>
    Private Sub triangle49_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_4.MouseUpEvent

        ' A right release only swaps which picture is visible and raises triangle49_5 above its
        ' siblings; the flags below are neither reset nor read on this path.
        If e.button = 2 Then
            triangle49_4.Visible = False
            triangle49_5.Visible = True
            triangle49_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any other button skips this but still goes
        ' through the whole placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are tested against 0 and 1 further down, so they must start at 0 on each
        ' release: trg1, trg2 and trg3 record which anchor attempt succeeded, and trd and trh
        ' record whether the second and third neighbours were found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values 1, 2 and 8 that this handler pairs with neighbour numbers: chiffre1g with a
        ' number read through a "d" key, chiffre1d with one read through a "g" key, and chiffre1h
        ' with one read through a "b" key.
        chiffre1g = 1
        chiffre1d = 2
        chiffre1h = 8


        'GAUCHES

        For a = 1 To 61


            ' Builds names such as "triangle12_3" for rows 1 to 61 and odd indexes 1, 3 and 5
            ' only. A name with no matching control in Panel1 is simply skipped.
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                ' Each built name is compared against every control in Panel1, so the whole
                ' control list is walked once per name.
                For Each ctrl In Panel1.Controls

                    ' Only triangles already placed (Enabled = False) can act as anchors, and only
                    ' while triangle49_4's Top is above socle1's Top minus one triangle height.
                    If ctrl.Name = triangle Then


                        'pendant le cassage
                        If ctrl.Enabled = False And triangle49_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 skips the 8 letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d". A length of 12 covers the longest
                            ' suffix, "61_5".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"                   'création couleur bleue
                            ' couleur is read right after this call, so the branch below depends
                            ' on the value it holds once the call returns.
                            couleur_triangle()

                            ' Snap window of plus or minus 10 px on both axes around a point 30 px
                            ' right of the anchor. Example: anchor at Left 100, Top 200 and piece
                            ' at Left 125, Top 207 give -5 and 7, so the piece snaps.
                            If (triangle49_4.Top - ctrl.Top <= 10) And (triangle49_4.Top - ctrl.Top) >= -10 And (triangle49_4.Left - (ctrl.Left + 30) <= 10 And triangle49_4.Left - (ctrl.Left + 30) >= -10) Then  'jaune,bleu
                                ' On this side only couleur 3 or 4 is accepted; any other value
                                ' rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage() is called with the same key string, and chiffred
                                    ' is read right after it as the number for this side.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()                                                             'régénération du chiffre 2
                                    chiffre2d = chiffred
                                    'recalage du triangle
                                    triangle49_4.Top = ctrl.Top
                                    ' Snapping to the exact offset lets the neighbour scans below
                                    ' use strict equality instead of a tolerance. Disabling the
                                    ' piece marks it as placed for every later scan.
                                    triangle49_4.Left = ctrl.Left + 30
                                    triangle49_4.Enabled = False
                                    ' Records that the first anchor attempt succeeded; the second
                                    ' and third attempts only run while this stays 0.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle49_1's
                                    ' position and the whole release ends, so no window opens and
                                    ' the counter is not incremented.
                                    triangle49_4.Top = triangle49_1.Top
                                    triangle49_4.Left = triangle49_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next


                'DROIT

            Next
        Next

        ' The neighbour search runs only after a successful anchor, because it relies on the
        ' snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    ' Same odd-index name scheme as the anchor search.
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            'pendant le cassage
                            If ctrl2.Enabled = False Then

                                ' The "g" key reads the side of the neighbour that faces the piece
                                ' from its right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"               'création couleur jaune
                                couleur_triangle()


                                ' Exact match 30 px to the right at the same Top. Example: piece
                                ' snapped at Left 130, Top 200 matches a placed control at Left
                                ' 160, Top 200.
                                If triangle49_4.Left + 30 = ctrl2.Left And triangle49_4.Top = ctrl2.Top Then 'bleu,jaune,orange,rouge
                                    ' Any couleur from 1 to 4 is accepted here; any other value
                                    ' rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()                                                             'régénération du chiffre 2
                                        ' chiffreg is read right after chiffrage() and kept as the
                                        ' second pair's neighbour number.
                                        chiffre3g = chiffreg

                                        ' Marks that a second problem line exists; when this stays
                                        ' 0, the window shows "/" placeholders for that line.
                                        trd1 = 1
                                    Else                                             'recalage du triangle
                                        ' Rejecting after a snap must also set Enabled back to
                                        ' True, which undoes the placed marker so the piece can be
                                        ' dragged again and is not treated as placed by scans that
                                        ' look for Enabled = False.
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        triangle49_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                            'DROITS
                        End If
                    Next
                Next
            Next
        End If


        'BAS

        If trg1 = 1 Then
            ' Bottom-edge check, run only after an anchor, looking for a placed odd-index control
            ' exactly 53 px higher at the same Left.
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            'pendant le cassage
                            If ctrl3.Enabled = False Then

                                ' The "b" key selects the neighbour's side that touches the piece
                                ' vertically.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"                   'création couleur bleue
                                couleur_triangle()

                                ' Example: the piece at Top 153, Left 60 matches a placed control
                                ' at Top 100, Left 60.
                                If triangle49_4.Top - 53 = ctrl3.Top And triangle49_4.Left = ctrl3.Left Then 'jaune,bleu

                                    ' Only couleur 1 or 4 is accepted for this vertical contact.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()                                                             'régénération du chiffre 2
                                        ' chiffreb is read right after chiffrage() and becomes the
                                        ' third pair's neighbour number.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        ' Same rejection as above: restore the position, re-enable
                                        ' the piece and stop before any window or counter update.
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        triangle49_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        'HAUT

        For h = 1 To 61
            ' Overlap check over even indexes 2, 4 and 6: a placed even-index triangle at exactly
            ' the piece's position cancels the drop.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                ' Same name-matching walk over Panel1 as the scans above.
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        'pendant le cassage
                        If ctrl4.Enabled = False Then

                            ' triangle49_4 is itself disabled after snapping and matches its own
                            ' name when h is 49 and i is 4, so its own name must be excluded or
                            ' every snapped drop would cancel itself.
                            If triangle49_4.Top = ctrl4.Top And triangle49_4.Left = ctrl4.Left And ctrl4.Name <> "triangle49_4" Then
                                ' Exiting here leaves the trg, trd and trh flags set, but the
                                ' window and counter steps below are never reached on this
                                ' release.
                                triangle49_4.Enabled = True
                                triangle49_4.Top = triangle49_1.Top
                                triangle49_4.Left = triangle49_1.Left
                                triangle49_4.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        '           ***************NUMÉRISSATION*************

        If trg1 = 1 Then


            ' A new calculseul window is created and shown for each successful drop; its fields
            ' are filled only after Show.
            Dim fen1 As New calculseul()
            fen1.Show()
            ' Timer2 is started and valide is set to "1" on every successful drop before the
            ' problem fields are filled.
            Me.Timer2.Enabled = True
            Me.valide.Text = "1"

            'droit de chiffre 1

            If operation = 1 Then
                ' operation 1 is addition: the anchor's d-key number is paired with chiffre1g.
                fen1.chiffre1.Text = chiffre2d
                fen1.chiffre2.Text = chiffre1g
                fen1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the shown difference is never
                ' negative. Example: 3 and 1 show "3 - 1"; equal values take the Else branch with
                ' the same text.
                If chiffre2d > chiffre1g Then
                    fen1.chiffre1.Text = chiffre2d
                    fen1.chiffre2.Text = chiffre1g
                Else
                    fen1.chiffre1.Text = chiffre1g
                    fen1.chiffre2.Text = chiffre2d
                End If
                fen1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) is 1 or 2, because Rnd() lies in [0, 1), so the two factors
                ' of the product come out in random order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fen1.chiffre1.Text = chiffre2d
                    fen1.chiffre2.Text = chiffre1g

                Else
                    fen1.chiffre1.Text = chiffre1g
                    fen1.chiffre2.Text = chiffre2d

                End If

                fen1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' For division the larger value is written first as the dividend, as for
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    fen1.chiffre1.Text = chiffre2d
                    fen1.chiffre2.Text = chiffre1g
                Else
                    fen1.chiffre1.Text = chiffre1g
                    fen1.chiffre2.Text = chiffre2d
                End If
                fen1.signe1.Text = ":"
            End If

            'droit de chiffre 2

            If trd1 = 1 Then

                ' Second problem line, filled only when the right-side neighbour was found: its
                ' g-key number with chiffre1d, using the same four operation rules.
                If operation = 1 Then
                    fen1.chiffre3.Text = chiffre3g
                    fen1.chiffre4.Text = chiffre1d
                    fen1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger of the two first, so the second difference is non-negative.
                    If chiffre3g > chiffre1d Then
                        fen1.chiffre3.Text = chiffre3g
                        fen1.chiffre4.Text = chiffre1d
                    Else
                        fen1.chiffre3.Text = chiffre1d
                        fen1.chiffre4.Text = chiffre3g
                    End If
                    fen1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Random factor order, drawn independently of the first line.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fen1.chiffre3.Text = chiffre3g
                        fen1.chiffre4.Text = chiffre1d
                    Else
                        fen1.chiffre3.Text = chiffre1d
                        fen1.chiffre4.Text = chiffre3g

                    End If

                    fen1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    ' Larger value as the dividend.
                    If chiffre3g > chiffre1d Then
                        fen1.chiffre3.Text = chiffre3g
                        fen1.chiffre4.Text = chiffre1d
                    Else
                        fen1.chiffre3.Text = chiffre1d
                        fen1.chiffre4.Text = chiffre3g
                    End If
                    fen1.signe2.Text = ":"
                End If

            End If
            'bas de chiffre 1

            If trh1 = 1 Then

                ' Third problem line from the vertical contact: the b-key number with chiffre1h.
                If operation = 1 Then
                    fen1.chiffre5.Text = chiffre4b
                    fen1.chiffre6.Text = chiffre1h
                    fen1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first.
                    If chiffre4b > chiffre1h Then
                        fen1.chiffre5.Text = chiffre4b
                        fen1.chiffre6.Text = chiffre1h
                    Else
                        fen1.chiffre5.Text = chiffre1h
                        fen1.chiffre6.Text = chiffre4b
                    End If
                    fen1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    ' Random factor order for the third product.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fen1.chiffre5.Text = chiffre4b
                        fen1.chiffre6.Text = chiffre1h
                    Else
                        fen1.chiffre5.Text = chiffre1h
                        fen1.chiffre6.Text = chiffre4b

                    End If

                    fen1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    ' Larger value as the dividend.
                    If chiffre4b > chiffre1h Then
                        fen1.chiffre5.Text = chiffre4b
                        fen1.chiffre6.Text = chiffre1h
                    Else
                        fen1.chiffre5.Text = chiffre1h
                        fen1.chiffre6.Text = chiffre4b
                    End If
                    fen1.signe3.Text = ":"


                End If
            End If
            ' With no second neighbour the line shows "/" and its result field is disabled, so the
            ' window only asks for answers that exist.
            If trd1 = 0 Then
                fen1.chiffre3.Text = "/"
                fen1.chiffre4.Text = "/"
                fen1.resultat2.Text = "/"
                fen1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fen1.chiffre5.Text = "/"
                fen1.chiffre6.Text = "/"
                fen1.resultat3.Text = "/"
                fen1.resultat3.Enabled = False
            End If

            ' The total field is disabled only when both extra lines are missing; with even one
            ' extra line it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                fen1.total.Text = "/"
                fen1.total.Enabled = False

            End If

            ' With chiffremultiple = 1, each operand gets a "nombrechiffre x" multiplier label: m1
            ' and m2 for the first line, which always exists here, and m3 to m6 only for the lines
            ' that were found.
            If (chiffremultiple = 1) Then

                fen1.m1.Text = nombrechiffre & " x"
                fen1.m2.Text = nombrechiffre & " x"

                If (trd1 = 1) Then
                    fen1.m3.Text = nombrechiffre & " x"
                    fen1.m4.Text = nombrechiffre & " x"
                End If

                If (trh1 = 1) Then

                    fen1.m5.Text = nombrechiffre & " x"
                    fen1.m6.Text = nombrechiffre & " x"

                End If

            End If
        End If

        '          ****************PREMIER TRIANGLE GAUCHE*****************

        If trg1 = 0 Then
            'GAUCHES

            For a = 1 To 61


                ' Second attempt, reached only when the first found no anchor: the piece is tried
                ' 30 px left of a placed odd-index triangle.
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            'pendant le cassage
                            If ctrl.Enabled = False And triangle49_4.Top < socle1.Top - triangle1_1.Height Then

                                ' "g" key this time, because the anchor's side that faces the
                                ' piece is the other one.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"                   'création couleur jaune
                                couleur_triangle()

                                ' Snap window of plus or minus 10 px around a point 30 px left of
                                ' the anchor. Example: anchor at Left 100, Top 200 and piece at
                                ' Left 66, Top 195 give -4 and -5, so the piece snaps to Left 70,
                                ' Top 200.
                                If (triangle49_4.Top - ctrl.Top <= 10) And (triangle49_4.Top - ctrl.Top) >= -10 And triangle49_4.Left - (ctrl.Left - 30) <= 10 And triangle49_4.Left - (ctrl.Left - 30) >= -10 Then  'vert,rouge,bleu,jaune
                                    ' This anchor side accepts any couleur from 1 to 4.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()                                                             'régénération du chiffre 2
                                        ' The anchor's number is kept as chiffre2g for the first
                                        ' problem line.
                                        chiffre2g = chiffreg
                                        'recalage du triangle
                                        triangle49_4.Top = ctrl.Top
                                        ' Exact snap, then disabling marks the piece as placed, as
                                        ' in the first attempt.
                                        triangle49_4.Left = ctrl.Left - 30
                                        triangle49_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path; this handler never
                                        ' reads it.
                                        gauche = 1
                                    Else
                                        ' Mismatch: back to triangle49_1's position and stop, with
                                        ' no window and no count.
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next

                    'DROIT

                Next
            Next

            'GAUCHE SUIVANTS 1ER GAUCHE

            If trg2 = 1 Then

                ' Neighbour search on the far side: a placed control exactly 30 px left of the
                ' snapped piece.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                'pendant le cassage
                                If ctrl2.Enabled = False Then

                                    ' The "d" key reads the neighbour's side that faces the piece
                                    ' from its left.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"               'création couleur jaune
                                    couleur_triangle()


                                    ' Example: piece at Left 70, Top 200 matches a placed control
                                    ' at Left 40, Top 200.
                                    If triangle49_4.Left - 30 = ctrl2.Left And triangle49_4.Top = ctrl2.Top Then 'jaune,orange
                                        ' Only couleur 3 or 4 is accepted on this side.
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()                                                             'régénération du chiffre 2
                                            chiffre3d = chiffred

                                            ' Marks the second problem line for window fen2.
                                            trd2 = 1
                                        Else                                             'recalage du triangle
                                            ' Undo the snap (Enabled back to True) and abandon the
                                            ' release.
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                                'DROITS
                            End If
                        Next
                    Next
                Next
            End If


            'BAS

            If trg2 = 1 Then
                ' Same vertical check as in the first attempt, a control 53 px higher at the same
                ' Left, but it sets trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                'pendant le cassage
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"                   'création couleur bleue
                                    couleur_triangle()

                                    ' Example: piece at Top 253 matches a placed control at Top
                                    ' 200 with the same Left.
                                    If triangle49_4.Top - 53 = ctrl3.Top And triangle49_4.Left = ctrl3.Left Then 'jaune,bleu

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()                                                             'régénération du chiffre 2
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'HAUT

            For h = 1 To 61
                ' Overlap check again, against the position set by this second attempt.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            'pendant le cassage
                            If ctrl4.Enabled = False Then

                                ' The exclusion of the piece's own name is needed for the same
                                ' reason as in the first attempt.
                                If triangle49_4.Top = ctrl4.Top And triangle49_4.Left = ctrl4.Left And ctrl4.Name <> "triangle49_4" Then
                                    triangle49_4.Enabled = True
                                    triangle49_4.Top = triangle49_1.Top
                                    triangle49_4.Left = triangle49_1.Left
                                    triangle49_4.Enabled = True
                                    Exit Sub


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '           ***************NUMÉRISSATION*************

            If trg2 = 1 Then


                ' The window for the second attempt is filled from chiffre2g, chiffre3d and
                ' chiffre4b.
                Dim fen2 As New calculseul()
                fen2.Show()
                Me.Timer2.Enabled = True
                Me.valide.Text = "1"

                'gauche de chiffre 1

                If operation = 1 Then
                    ' First line: the anchor's g-key number with chiffre1d.
                    fen2.chiffre1.Text = chiffre2g
                    fen2.chiffre2.Text = chiffre1d
                    fen2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first for subtraction.
                    If chiffre2g > chiffre1d Then
                        fen2.chiffre1.Text = chiffre2g
                        fen2.chiffre2.Text = chiffre1d
                    Else
                        fen2.chiffre1.Text = chiffre1d
                        fen2.chiffre2.Text = chiffre2g
                    End If
                    fen2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Random factor order, 1 or 2.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fen2.chiffre1.Text = chiffre2g
                        fen2.chiffre2.Text = chiffre1d
                    Else
                        fen2.chiffre1.Text = chiffre1d
                        fen2.chiffre2.Text = chiffre2g

                    End If

                    fen2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    ' Larger value as the dividend.
                    If chiffre2g > chiffre1d Then
                        fen2.chiffre1.Text = chiffre2g
                        fen2.chiffre2.Text = chiffre1d
                    Else
                        fen2.chiffre1.Text = chiffre1d
                        fen2.chiffre2.Text = chiffre2g
                    End If
                    fen2.signe1.Text = ":"
                End If
                'droit de chiffre 2

                If trd2 = 1 Then

                    ' Second line: the left neighbour's d-key number with chiffre1g.
                    If operation = 1 Then
                        fen2.chiffre3.Text = chiffre3d
                        fen2.chiffre4.Text = chiffre1g
                        fen2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Larger first.
                        If chiffre3d > chiffre1g Then
                            fen2.chiffre3.Text = chiffre3d
                            fen2.chiffre4.Text = chiffre1g
                        Else
                            fen2.chiffre3.Text = chiffre1g
                            fen2.chiffre4.Text = chiffre3d
                        End If
                        fen2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        ' Random order for the second product.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fen2.chiffre3.Text = chiffre3d
                            fen2.chiffre4.Text = chiffre1g
                        Else
                            fen2.chiffre3.Text = chiffre1g
                            fen2.chiffre4.Text = chiffre3d

                        End If

                        fen2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        ' Larger value as the dividend.
                        If chiffre3d > chiffre1g Then
                            fen2.chiffre3.Text = chiffre3d
                            fen2.chiffre4.Text = chiffre1g
                        Else
                            fen2.chiffre3.Text = chiffre1g
                            fen2.chiffre4.Text = chiffre3d
                        End If
                        fen2.signe2.Text = ":"
                    End If


                End If
                'bas de chiffre 1

                If trh2 = 1 Then

                    ' Third line: the b-key number with chiffre1h, as in the first window.
                    If operation = 1 Then
                        fen2.chiffre5.Text = chiffre4b
                        fen2.chiffre6.Text = chiffre1h
                        fen2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fen2.chiffre5.Text = chiffre4b
                            fen2.chiffre6.Text = chiffre1h
                        Else
                            fen2.chiffre5.Text = chiffre1h
                            fen2.chiffre6.Text = chiffre4b
                        End If
                        fen2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fen2.chiffre5.Text = chiffre4b
                            fen2.chiffre6.Text = chiffre1h
                        Else
                            fen2.chiffre5.Text = chiffre1h
                            fen2.chiffre6.Text = chiffre4b

                        End If

                        fen2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fen2.chiffre5.Text = chiffre4b
                            fen2.chiffre6.Text = chiffre1h
                        Else
                            fen2.chiffre5.Text = chiffre1h
                            fen2.chiffre6.Text = chiffre4b
                        End If
                        fen2.signe3.Text = ":"

                    End If
                End If
                ' Missing lines get "/" and disabled result fields, the same rule as for fen1.
                If trd2 = 0 Then
                    fen2.chiffre3.Text = "/"
                    fen2.chiffre4.Text = "/"
                    fen2.resultat2.Text = "/"
                    fen2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fen2.chiffre5.Text = "/"
                    fen2.chiffre6.Text = "/"
                    fen2.resultat3.Text = "/"
                    fen2.resultat3.Enabled = False
                End If
                ' The total is disabled only when neither extra line exists.
                If trd2 = 0 And trh2 = 0 Then
                    fen2.total.Text = "/"
                    fen2.total.Enabled = False

                End If
                ' Multiplier labels for the first line and for each extra line that was found.
                If (chiffremultiple = 1) Then

                    fen2.m1.Text = nombrechiffre & " x"
                    fen2.m2.Text = nombrechiffre & " x"

                    If (trd2 = 1) Then
                        fen2.m3.Text = nombrechiffre & " x"
                        fen2.m4.Text = nombrechiffre & " x"
                    End If

                    If (trh2 = 1) Then

                        fen2.m5.Text = nombrechiffre & " x"
                        fen2.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If


        End If

        '          *************DEUXIÈME TRIANGLE GAUCHE*************

        If trg1 = 0 And trg2 = 0 Then


            'GAUCHES
            For a = 1 To 61


                ' Third attempt, reached only when both horizontal attempts failed: the piece is
                ' tried 53 px below a placed odd-index triangle.
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            'pendant le cassage
                            If ctrl.Enabled = False And triangle49_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The "b" key reads the anchor's side touching the piece
                                ' vertically.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"                   'création couleur bleue
                                couleur_triangle()

                                ' The anchor's Top plus 53 must lie within plus or minus 10 px of
                                ' the piece's Top, and the Lefts within 10 px. Example: anchor at
                                ' Top 100, Left 60 and piece at Top 148, Left 63 give -5 and 3, so
                                ' the piece snaps to Top 153, Left 60.
                                If (triangle49_4.Top - ctrl.Top - 53 <= 10) And (triangle49_4.Top - ctrl.Top - 53) >= -10 And (triangle49_4.Left - ctrl.Left <= 10 And triangle49_4.Left - ctrl.Left >= -10) Then  'jaune,bleu
                                    ' Only couleur 1 or 4 is accepted for this vertical anchor.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()                                                             'régénération du chiffre 2
                                        ' Kept as chiffre2b for the first line of fen3.
                                        chiffre2b = chiffreb
                                        'recalage du triangle
                                        triangle49_4.Top = ctrl.Top + 53
                                        ' Exact snap below the anchor, and disabling marks the
                                        ' piece as placed.
                                        triangle49_4.Left = ctrl.Left
                                        triangle49_4.Enabled = False
                                        ' Records the third attempt's success; the final blocks
                                        ' count it like trg1 and trg2.
                                        trg3 = 1
                                    Else
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next


                    'DROIT

                Next
            Next

            If trg3 = 1 Then
                ' Neighbour exactly 30 px left of the snapped piece, read through its "d" key.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                'pendant le cassage
                                If ctrl2.Enabled = False Then

                                    ' The "d" key selects the neighbour's side facing the piece.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"               'création couleur jaune
                                    couleur_triangle()


                                    ' Strict equality works because the piece was just snapped.
                                    If triangle49_4.Left - 30 = ctrl2.Left And triangle49_4.Top = ctrl2.Top Then  'jaune,orange
                                        ' Only couleur 3 or 4 is accepted.
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()                                                             'régénération du chiffre 2
                                            ' chiffred is read right after chiffrage() and kept as
                                            ' chiffre3d for the second line.
                                            chiffre3d = chiffred
                                            'recalage du triangle

                                            trd3 = 1
                                        Else
                                            ' Undo the snap and abandon the release.
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                                'DROITS
                            End If
                        Next


                    Next
                Next
            End If


            'BAS


            If trg3 = 1 Then
                ' Despite the heading, this scan checks a control 30 px to the right at the same
                ' Top, through its "g" key, and fills the third line.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                'pendant le cassage
                                If ctrl3.Enabled = False Then

                                    ' The "g" key selects the neighbour's side facing the piece
                                    ' from its right.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"                   'création couleur bleue
                                    couleur_triangle()

                                    ' Example: piece at Left 60, Top 153 matches a placed control
                                    ' at Left 90, Top 153.
                                    If triangle49_4.Left + 30 = ctrl3.Left And triangle49_4.Top = ctrl3.Top Then 'jaune,bleu

                                        ' Any couleur from 1 to 4 is accepted here.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()                                                             'régénération du chiffre 2
                                            ' Stored as chiffre4g and paired with chiffre1d in
                                            ' fen3.
                                            chiffre4g = chiffreg

                                            ' Marks the third line for fen3.
                                            trh3 = 1

                                        Else
                                            ' Undo the snap and abandon the release.
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'HAUT

            For h = 1 To 61
                ' Overlap check against the position set by the third attempt.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            'pendant le cassage
                            If ctrl4.Enabled = False Then

                                ' The exclusion of the piece's own name is needed here too, since
                                ' the snapped piece is disabled.
                                If triangle49_4.Top = ctrl4.Top And triangle49_4.Left = ctrl4.Left And ctrl4.Name <> "triangle49_4" Then
                                    triangle49_4.Enabled = True
                                    triangle49_4.Top = triangle49_1.Top
                                    triangle49_4.Left = triangle49_1.Left
                                    triangle49_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '           ***************NUMÉRISSATION*************

            If trg3 = 1 Then


                ' The window for the third attempt uses chiffre2b, chiffre3d and chiffre4g.
                Dim fen3 As New calculseul()
                fen3.Show()
                Me.Timer2.Enabled = True
                Me.valide.Text = "1"

                'gauche de chiffre 1

                If operation = 1 Then
                    ' First line: the anchor's b-key number with chiffre1h.
                    fen3.chiffre1.Text = chiffre2b
                    fen3.chiffre2.Text = chiffre1h
                    fen3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first.
                    If chiffre2b > chiffre1h Then
                        fen3.chiffre1.Text = chiffre2b
                        fen3.chiffre2.Text = chiffre1h
                    Else
                        fen3.chiffre1.Text = chiffre1h
                        fen3.chiffre2.Text = chiffre2b
                    End If
                    fen3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Random factor order.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fen3.chiffre1.Text = chiffre2b
                        fen3.chiffre2.Text = chiffre1h
                    Else
                        fen3.chiffre1.Text = chiffre1h
                        fen3.chiffre2.Text = chiffre2b

                    End If

                    fen3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    ' Larger value as the dividend.
                    If chiffre2b > chiffre1h Then
                        fen3.chiffre1.Text = chiffre2b
                        fen3.chiffre2.Text = chiffre1h
                    Else
                        fen3.chiffre1.Text = chiffre1h
                        fen3.chiffre2.Text = chiffre2b
                    End If
                    fen3.signe1.Text = ":"
                End If

                'droit de chiffre 2

                If trd3 = 1 Then

                    If operation = 1 Then
                        ' Second line: the left neighbour's number with chiffre1g.
                        fen3.chiffre3.Text = chiffre3d
                        fen3.chiffre4.Text = chiffre1g
                        fen3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Larger first.
                        If chiffre3d > chiffre1g Then
                            fen3.chiffre3.Text = chiffre3d
                            fen3.chiffre4.Text = chiffre1g
                        Else
                            fen3.chiffre3.Text = chiffre1g
                            fen3.chiffre4.Text = chiffre3d
                        End If
                        fen3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        ' Random order.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fen3.chiffre3.Text = chiffre3d
                            fen3.chiffre4.Text = chiffre1g
                        Else
                            fen3.chiffre3.Text = chiffre1g
                            fen3.chiffre4.Text = chiffre3d

                        End If

                        fen3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        ' Larger value as the dividend.
                        If chiffre3d > chiffre1g Then
                            fen3.chiffre3.Text = chiffre3d
                            fen3.chiffre4.Text = chiffre1g
                        Else
                            fen3.chiffre3.Text = chiffre1g
                            fen3.chiffre4.Text = chiffre3d
                        End If
                        fen3.signe2.Text = ":"
                    End If
                End If


                'bas de chiffre 1

                If trh3 = 1 Then

                    If operation = 1 Then
                        ' Third line: the right neighbour's g-key number with chiffre1d.
                        fen3.chiffre5.Text = chiffre4g
                        fen3.chiffre6.Text = chiffre1d
                        fen3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        ' Larger first.
                        If chiffre4g > chiffre1d Then
                            fen3.chiffre5.Text = chiffre4g
                            fen3.chiffre6.Text = chiffre1d
                        Else
                            fen3.chiffre5.Text = chiffre1d
                            fen3.chiffre6.Text = chiffre4g
                        End If
                        fen3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        ' Random order.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fen3.chiffre5.Text = chiffre4g
                            fen3.chiffre6.Text = chiffre1d
                        Else
                            fen3.chiffre5.Text = chiffre1d
                            fen3.chiffre6.Text = chiffre4g

                        End If

                        fen3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        ' Larger value as the dividend.
                        If chiffre4g > chiffre1d Then
                            fen3.chiffre5.Text = chiffre4g
                            fen3.chiffre6.Text = chiffre1d
                        Else
                            fen3.chiffre5.Text = chiffre1d
                            fen3.chiffre6.Text = chiffre4g
                        End If
                        fen3.signe3.Text = ":"


                    End If
                End If
                ' Placeholders and disabled result fields for missing lines, as in the other
                ' windows.
                If trd3 = 0 Then
                    fen3.chiffre3.Text = "/"
                    fen3.chiffre4.Text = "/"
                    fen3.resultat2.Text = "/"
                    fen3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fen3.chiffre5.Text = "/"
                    fen3.chiffre6.Text = "/"
                    fen3.resultat3.Text = "/"
                    fen3.resultat3.Enabled = False
                End If

                ' The total is disabled only when both extra lines are absent.
                If trd3 = 0 And trh3 = 0 Then
                    fen3.total.Text = "/"
                    fen3.total.Enabled = False

                End If

                ' Multiplier labels for the lines present in fen3.
                If (chiffremultiple = 1) Then

                    fen3.m1.Text = nombrechiffre & " x"
                    fen3.m2.Text = nombrechiffre & " x"

                    If (trd3 = 1) Then
                        fen3.m3.Text = nombrechiffre & " x"
                        fen3.m4.Text = nombrechiffre & " x"
                    End If

                    If (trh3 = 1) Then

                        fen3.m5.Text = nombrechiffre & " x"
                        fen3.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' Reached without an Exit Sub when no anchor was within snap range, so the piece simply
        ' goes back to triangle49_1's position.
        If (trg1 = 0 And trg2 = 0 And trg3 = 0) Then             'remet le triangle1 en place
            triangle49_4.Top = triangle49_1.Top
            triangle49_4.Left = triangle49_1.Left

        End If

        ' Counts one placed triangle per successful release, however many problem lines the window
        ' shows.
        If (trg1 = 1 Or trg2 = 1 Or trg3 = 1) Then              'ajoute 1 au compteur des triangles cassés

            compteurtriangle += 1
            ' The label shows the running count held in compteurtriangle.
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
