' Handles dropping the triangle51_2 piece on the board. On mouse release it tries to snap the
' piece beside a piece that is already placed, checks the colours of every side it now touches,
' and opens a calculseul form with one arithmetic exercise for each touching pair of side numbers.
' Three attachment modes are tried in a fixed order: right of an anchor, left of it, then below
' it. Each later mode runs only if no earlier one snapped. Placement state lives in shared form
' fields: the trg/trd/trh flags, the chiffre* side numbers, couleur1/couleur around
' couleur_triangle, chiffre and its results around chiffrage, and compteurtriangle. A placed piece
' is marked by Enabled = False, and any rejected drop sends the piece back to triangle51_1's
' position.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle51_2. After the right-button branch, each mode goes
    ''' through four steps in order: snap to an anchor, check the neighbours, check for overlap,
    ''' then open the exercise form. Every rejection in those steps exits at once, so a step runs
    ''' only if all the earlier ones passed.
    ''' </summary>
    Private Sub triangle51_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_2.MouseUpEvent
        ' The right button hides this piece and brings triangle51_3 to the front instead. The
        ' placement code below does not run for triangle51_2 after this.
        If e.button = 2 Then
            triangle51_2.Visible = False
            triangle51_3.Visible = True
            triangle51_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release with any button number other than 1 or
        ' 2 still falls through into the placement code below, and _mouseDown stays as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are form fields, so they are cleared on every release; a trg flag left at
        ' 1 by an earlier drop would otherwise skip later modes and open a form. trg1, trg2 and
        ' trg3 record which mode snapped the piece. The trd and trh flags record whether that
        ' mode's second and third neighbour checks found a matching piece.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        'chiffres du haut
        chiffre1g = 4
        ' chiffre1g, chiffre1d and chiffre1h hold this piece's three fixed numbers (4, 5 and 1).
        ' Each exercise pairs one of them with the number read from the neighbour side it touches.
        ' For example, in the first mode the anchor's d-side number (chiffre2d) is paired with
        ' chiffre1g.
        chiffre1d = 5
        chiffre1h = 1
        'chiffres du haut

        'division triangle 2e ligne vers le haut à gauche
        For a = 1 To 61
            ' Candidate anchors are looked up by name, from triangle1_1 to triangle61_5, with odd
            ' suffixes only; a name with no control in Panel1 simply matches nothing. The whole
            ' Panel1.Controls collection is scanned for every name, and the scan does not stop
            ' after a snap. A later matching anchor can therefore move the piece again and
            ' overwrite chiffre2d.
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces, meaning ones already placed, can serve as anchors,
                        ' and the drop must be high enough: the piece's Top must be less than
                        ' socle1.Top minus one piece height. With socle1.Top = 500 and
                        ' triangle1_1.Height = 53, any Top of 447 or more skips the anchor test.
                        If ctrl.Enabled = False And triangle51_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, up to 12 characters. So "triangle12_3" gives "12_3", and
                            ' couleur1 becomes "coul12_3d". couleur_triangle is called with this
                            ' key in couleur1, and couleur is read afterwards as that side's
                            ' colour.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the target spot,
                            ' which is 30 pixels right of the anchor at the same Top. With the
                            ' anchor at Left 100, Top 200, the target is (130, 200). A drop at
                            ' (137, 195) gives differences 7 and -5 and snaps, while a drop at
                            ' Left 142 gives 12 and is ignored.
                            If triangle51_2.Top - ctrl.Top <= 10 And triangle51_2.Top - ctrl.Top >= -10 And triangle51_2.Left - (ctrl.Left + 30) <= 10 And triangle51_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour 1 or 4 on the anchor's d side is accepted. Being in
                                ' range of an anchor with any other colour rejects the drop
                                ' outright and ends the handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage takes the key in chiffre, and its result is read
                                    ' from chiffred. The value is kept as chiffre2d for the first
                                    ' exercise pair.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates, which the later neighbour
                                    ' and overlap checks rely on because they compare positions
                                    ' for equality with no tolerance.
                                    triangle51_2.Top = ctrl.Top
                                    triangle51_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed for every scan in this
                                    ' handler that tests Enabled = False. It is also why the
                                    ' overlap check later has to exclude this piece by name.
                                    triangle51_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Returning to triangle51_1's position and exiting means no
                                    ' exercise form opens and the counter does not change.
                                    triangle51_2.Top = triangle51_1.Top
                                    triangle51_2.Left = triangle51_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'division triangle 2e ligne vers le haut à gauche
        'division triangle 1er ligne éloignée de la ligne limite
        If trg1 = 1 Then
            ' With the piece snapped, every placed odd-suffix piece is scanned again to find the
            ' neighbours the piece now touches. The same name scheme and full-collection scan
            ' apply as in the anchor loop.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour on the right is read on its g side, so the colour
                                ' key ends in "g".
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' A neighbour counts only if its Left is exactly 30 more and its
                                ' Top is equal. A piece even one pixel off is ignored, not
                                ' rejected.
                                If triangle51_2.Left + 30 = ctrl2.Left And triangle51_2.Top = ctrl2.Top Then
                                    ' Colour 3 or 4 is required on that g side. A touching
                                    ' neighbour with any other colour undoes the placement.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffreg holds chiffrage's result for a g key. It
                                        ' becomes chiffre3g, which is paired with chiffre1d in the
                                        ' second exercise.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoing the snap restores the position and sets Enabled
                                        ' back to True, so the piece no longer counts as placed.
                                        ' trg1 stays 1, but the exit skips everything that reads
                                        ' it.
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        triangle51_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'division triangle 1er ligne éloignée de la ligne limite
        'division triangle 1er ligne la plus proche de la ligne limite
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The piece directly above is read on its b side.
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Exact match only: the neighbour's Top must be exactly 53 less
                                ' and its Left equal. Any colour from 1 to 4 is accepted, and a
                                ' value outside that range rejects the drop.
                                If triangle51_2.Top - 53 = ctrl3.Top And triangle51_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffreb becomes chiffre4b, which is paired with
                                        ' chiffre1h in the third exercise.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        triangle51_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'division triangle 1er ligne la plus proche de la ligne limite

        'chiffres de fin
        For h = 1 To 61
            ' No placed even-suffix piece (triangle1_2 to triangle61_6) may already sit at exactly
            ' the same Top and Left. This check runs even when nothing snapped; it then tests the
            ' spot where the piece was dropped.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle51_2 is itself an even-suffix name and is disabled after a
                            ' snap, so it is excluded by name. Without that, every successful snap
                            ' would collide with itself and be undone.
                            If triangle51_2.Top = ctrl4.Top And triangle51_2.Left = ctrl4.Left And ctrl4.Name <> "triangle51_2" Then
                                triangle51_2.Enabled = True
                                triangle51_2.Top = triangle51_1.Top
                                triangle51_2.Left = triangle51_1.Left
                                triangle51_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'chiffres de fin

        'calcul de triangle
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful placement in this
            ' mode. Its fields are filled after Show, while the form is already visible.
            Dim tl As New calculseul
            tl.Show()
            ' operation selects the exercise type, as the sign put in signe1 shows: 1 addition, 2
            ' subtraction, 3 multiplication, 4 division. Any other value leaves the operands and
            ' signs unset, though the "/" placeholders below still apply.
            If operation = 1 Then
                tl.chiffre1.Text = chiffre2d
                tl.chiffre2.Text = chiffre1g
                tl.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The greater value goes first so the subtraction is never negative. On a tie the
                ' else branch puts chiffre1g first, which gives the same pair. Example: chiffre2d
                ' = 2 and chiffre1g = 4 shows 4 - 2.
                If chiffre2d > chiffre1g Then
                    tl.chiffre1.Text = chiffre2d
                    tl.chiffre2.Text = chiffre1g
                Else
                    tl.chiffre1.Text = chiffre1g
                    tl.chiffre2.Text = chiffre2d
                End If
                tl.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3), and Int gives 1 or 2 with equal chance to choose which factor is
                ' shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    tl.chiffre1.Text = chiffre2d
                    tl.chiffre2.Text = chiffre1g
                Else
                    tl.chiffre1.Text = chiffre1g
                    tl.chiffre2.Text = chiffre2d
                End If
                tl.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the greater value first; for example, 5 and 1 always show as
                ' 5 : 1.
                If chiffre2d > chiffre1g Then
                    tl.chiffre1.Text = chiffre2d
                    tl.chiffre2.Text = chiffre1g
                Else
                    tl.chiffre1.Text = chiffre1g
                    tl.chiffre2.Text = chiffre2d
                End If
                tl.signe1.Text = ":"
            End If

            ' The second pair is filled only when the right-hand neighbour was found. It follows
            ' the same ordering rules for each operation as the first pair.
            If trd1 = 1 Then
                If operation = 1 Then
                    tl.chiffre3.Text = chiffre3g
                    tl.chiffre4.Text = chiffre1d
                    tl.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        tl.chiffre3.Text = chiffre3g
                        tl.chiffre4.Text = chiffre1d
                    Else
                        tl.chiffre3.Text = chiffre1d
                        tl.chiffre4.Text = chiffre3g
                    End If
                    tl.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each pair draws its own random order, so the factors of the three pairs in
                    ' one form can be ordered differently.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        tl.chiffre3.Text = chiffre3g
                        tl.chiffre4.Text = chiffre1d
                    Else
                        tl.chiffre3.Text = chiffre1d
                        tl.chiffre4.Text = chiffre3g
                    End If
                    tl.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        tl.chiffre3.Text = chiffre3g
                        tl.chiffre4.Text = chiffre1d
                    Else
                        tl.chiffre3.Text = chiffre1d
                        tl.chiffre4.Text = chiffre3g
                    End If
                    tl.signe2.Text = ":"
                End If
            End If

            ' The third pair joins the b-side number of the piece above with chiffre1h; for
            ' example, chiffre4b = 3 with operation 1 shows 3 + 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    tl.chiffre5.Text = chiffre4b
                    tl.chiffre6.Text = chiffre1h
                    tl.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        tl.chiffre5.Text = chiffre4b
                        tl.chiffre6.Text = chiffre1h
                    Else
                        tl.chiffre5.Text = chiffre1h
                        tl.chiffre6.Text = chiffre4b
                    End If
                    tl.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        tl.chiffre5.Text = chiffre4b
                        tl.chiffre6.Text = chiffre1h
                    Else
                        tl.chiffre5.Text = chiffre1h
                        tl.chiffre6.Text = chiffre4b
                    End If
                    tl.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        tl.chiffre5.Text = chiffre4b
                        tl.chiffre6.Text = chiffre1h
                    Else
                        tl.chiffre5.Text = chiffre1h
                        tl.chiffre6.Text = chiffre4b
                    End If
                    tl.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour turns its pair into "/" placeholders and disables its result
            ' box, so only the pairs that actually touch can be answered.
            If trd1 = 0 Then
                tl.chiffre3.Text = "/"
                tl.chiffre4.Text = "/"
                tl.resultat2.Text = "/"
                tl.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                tl.chiffre5.Text = "/"
                tl.chiffre6.Text = "/"
                tl.resultat3.Text = "/"
                tl.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra pairs are missing, leaving just the first
            ' exercise. With one extra pair present, it stays open.
            If trd1 = 0 And trh1 = 0 Then
                tl.total.Text = "/"
                tl.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand label gets nombrechiffre followed by "
            ' x". m1 and m2 always get it; m3 to m6 only do for pairs that exist. With
            ' nombrechiffre = 3, m1 reads "3 x".
            If chiffremultiple = 1 Then
                tl.m1.Text = nombrechiffre & " x"
                tl.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    tl.m3.Text = nombrechiffre & " x"
                    tl.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    tl.m5.Text = nombrechiffre & " x"
                    tl.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'calcul de triangle

        'division triangle 2e ligne vers le haut à droite
        If trg1 = 0 Then
            ' The left-of-anchor mode runs only if the first mode did not snap. It mirrors the
            ' first mode with the sides swapped: the target spot is 30 pixels left of the anchor,
            ' the anchor is read on its g side, and neighbours are looked for at exactly 30 pixels
            ' left and 53 pixels above.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's g side is tested, and colour 3 or 4 is
                                ' required.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Tolerance is again 10 pixels either way, now around (ctrl.Left -
                                ' 30, ctrl.Top). An anchor at Left 100 gives a target Left of 70,
                                ' so drops from 60 to 80 qualify.
                                If triangle51_2.Top - ctrl.Top <= 10 And triangle51_2.Top - ctrl.Top >= -10 And triangle51_2.Left - (ctrl.Left - 30) <= 10 And triangle51_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_2.Top = ctrl.Top
                                        triangle51_2.Left = ctrl.Left - 30
                                        triangle51_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this mode and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        ' A wrong colour sends the piece back and exits before any
                                        ' exercise or counter update.
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'division triangle 2e ligne vers le haut à droite
            'division triangle 1er ligne éloignée de la ligne limite
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' The neighbour must be exactly 30 pixels left at the same
                                    ' Top. Its d side must be colour 1 or 4, and its number
                                    ' becomes chiffre3d.
                                    If triangle51_2.Left - 30 = ctrl2.Left And triangle51_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'division triangle 1er ligne éloignée de la ligne limite
            'division triangle 1er ligne la plus proche de la ligne limite
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    ' This is the same check for the piece above as in the first
                                    ' mode, here filling chiffre4b and trh2.
                                    If triangle51_2.Top - 53 = ctrl3.Top And triangle51_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'division triangle 1er ligne la plus proche de la ligne limite

            'chiffre fin
            For h = 1 To 61
                ' This is the same overlap check as in the first mode. It also runs when this mode
                ' did not snap, testing the piece where it was dropped.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_2.Top = ctrl4.Top And triangle51_2.Left = ctrl4.Left And ctrl4.Name <> "triangle51_2" Then
                                    triangle51_2.Enabled = True
                                    triangle51_2.Top = triangle51_1.Top
                                    triangle51_2.Left = triangle51_1.Left
                                    triangle51_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'chiffre fin


            'calcul de triangle
            If trg2 = 1 Then
                ' Pairs for this mode are chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
                ' chiffre4b with chiffre1h. They are built with the same ordering rules as in the
                ' first mode.
                Dim tl As New calculseul
                tl.Show()
                If operation = 1 Then
                    tl.chiffre1.Text = chiffre2g
                    tl.chiffre2.Text = chiffre1d
                    tl.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        tl.chiffre1.Text = chiffre2g
                        tl.chiffre2.Text = chiffre1d
                    Else
                        tl.chiffre1.Text = chiffre1d
                        tl.chiffre2.Text = chiffre2g
                    End If
                    tl.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        tl.chiffre1.Text = chiffre2g
                        tl.chiffre2.Text = chiffre1d
                    Else
                        tl.chiffre1.Text = chiffre1d
                        tl.chiffre2.Text = chiffre2g
                    End If
                    tl.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        tl.chiffre1.Text = chiffre2g
                        tl.chiffre2.Text = chiffre1d
                    Else
                        tl.chiffre1.Text = chiffre1d
                        tl.chiffre2.Text = chiffre2g
                    End If
                    tl.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        tl.chiffre3.Text = chiffre3d
                        tl.chiffre4.Text = chiffre1g
                        tl.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            tl.chiffre3.Text = chiffre3d
                            tl.chiffre4.Text = chiffre1g
                        Else
                            tl.chiffre3.Text = chiffre1g
                            tl.chiffre4.Text = chiffre3d
                        End If
                        tl.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            tl.chiffre3.Text = chiffre3d
                            tl.chiffre4.Text = chiffre1g
                        Else
                            tl.chiffre3.Text = chiffre1g
                            tl.chiffre4.Text = chiffre3d
                        End If
                        tl.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            tl.chiffre3.Text = chiffre3d
                            tl.chiffre4.Text = chiffre1g
                        Else
                            tl.chiffre3.Text = chiffre1g
                            tl.chiffre4.Text = chiffre3d
                        End If
                        tl.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        tl.chiffre5.Text = chiffre4b
                        tl.chiffre6.Text = chiffre1h
                        tl.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            tl.chiffre5.Text = chiffre4b
                            tl.chiffre6.Text = chiffre1h
                        Else
                            tl.chiffre5.Text = chiffre1h
                            tl.chiffre6.Text = chiffre4b
                        End If
                        tl.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            tl.chiffre5.Text = chiffre4b
                            tl.chiffre6.Text = chiffre1h
                        Else
                            tl.chiffre5.Text = chiffre1h
                            tl.chiffre6.Text = chiffre4b
                        End If
                        tl.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            tl.chiffre5.Text = chiffre4b
                            tl.chiffre6.Text = chiffre1h
                        Else
                            tl.chiffre5.Text = chiffre1h
                            tl.chiffre6.Text = chiffre4b
                        End If
                        tl.signe3.Text = ":"
                    End If
                End If

                ' The placeholders and disabled boxes follow trd2 and trh2 exactly as they follow
                ' trd1 and trh1 in the first mode.
                If trd2 = 0 Then
                    tl.chiffre3.Text = "/"
                    tl.chiffre4.Text = "/"
                    tl.resultat2.Text = "/"
                    tl.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    tl.chiffre5.Text = "/"
                    tl.chiffre6.Text = "/"
                    tl.resultat3.Text = "/"
                    tl.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    tl.total.Text = "/"
                    tl.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    tl.m1.Text = nombrechiffre & " x"
                    tl.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        tl.m3.Text = nombrechiffre & " x"
                        tl.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        tl.m5.Text = nombrechiffre & " x"
                        tl.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
            'calcul de triangle
        End If
        'division triangle 2e ligne vers le haut à droite

        'division triangle 2e ligne vers le bas
        If trg1 = 0 And trg2 = 0 Then
            ' The below-anchor mode is the last fallback and runs only when neither side mode
            ' snapped. The anchor must be 53 pixels above the target spot, and any anchor colour
            ' from 1 to 4 on its b side is accepted.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: an anchor at (100, 200) gives a target of Left 100, Top
                                ' 253. A drop at (95, 260) gives a Top difference of 260 - 200 -
                                ' 53 = 7 and a Left difference of -5, so it snaps.
                                If triangle51_2.Top - ctrl.Top - 53 <= 10 And triangle51_2.Top - ctrl.Top - 53 >= -10 And triangle51_2.Left - ctrl.Left <= 10 And triangle51_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece is placed exactly 53 pixels below the anchor,
                                        ' the same offset the other modes use for their check of
                                        ' the piece above.
                                        triangle51_2.Top = ctrl.Top + 53
                                        triangle51_2.Left = ctrl.Left
                                        triangle51_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'division triangle 2e ligne vers le bas
            'division triangle 1er ligne éloignée de la ligne limite
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' In this mode the neighbour 30 pixels to the left is read on
                                    ' its d side (colour 1 or 4) and gives chiffre3d.
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle51_2.Left - 30 = ctrl2.Left And triangle51_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'division triangle 1er ligne éloignée de la ligne limite
            'division triangle 1er ligne la plus proche de la ligne limite
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    ' The neighbour 30 pixels to the right is read on its g side
                                    ' (colour 3 or 4) and gives chiffre4g. Its flag is trh3, so it
                                    ' fills the third exercise row.
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle51_2.Left + 30 = ctrl3.Left And triangle51_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'division triangle 1er ligne la plus proche de la ligne limite
            'chiffre fin
            For h = 1 To 61
                ' This is the same overlap check; it runs here too even when no anchor was found.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_2.Top = ctrl4.Top And triangle51_2.Left = ctrl4.Left And ctrl4.Name <> "triangle51_2" Then
                                    triangle51_2.Enabled = True
                                    triangle51_2.Top = triangle51_1.Top
                                    triangle51_2.Left = triangle51_1.Left
                                    triangle51_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'chiffre fin

            'calcul de triangle
            If trg3 = 1 Then
                ' Pairs for this mode are chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
                ' chiffre4g with chiffre1d.
                Dim tl As New calculseul
                tl.Show()
                If operation = 1 Then
                    tl.chiffre1.Text = chiffre2b
                    tl.chiffre2.Text = chiffre1h
                    tl.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        tl.chiffre1.Text = chiffre2b
                        tl.chiffre2.Text = chiffre1h
                    Else
                        tl.chiffre1.Text = chiffre1h
                        tl.chiffre2.Text = chiffre2b
                    End If
                    tl.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        tl.chiffre1.Text = chiffre2b
                        tl.chiffre2.Text = chiffre1h
                    Else
                        tl.chiffre1.Text = chiffre1h
                        tl.chiffre2.Text = chiffre2b
                    End If
                    tl.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        tl.chiffre1.Text = chiffre2b
                        tl.chiffre2.Text = chiffre1h
                    Else
                        tl.chiffre1.Text = chiffre1h
                        tl.chiffre2.Text = chiffre2b
                    End If
                    tl.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        tl.chiffre3.Text = chiffre3d
                        tl.chiffre4.Text = chiffre1g
                        tl.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            tl.chiffre3.Text = chiffre3d
                            tl.chiffre4.Text = chiffre1g
                        Else
                            tl.chiffre3.Text = chiffre1g
                            tl.chiffre4.Text = chiffre3d
                        End If
                        tl.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            tl.chiffre3.Text = chiffre3d
                            tl.chiffre4.Text = chiffre1g
                        Else
                            tl.chiffre3.Text = chiffre1g
                            tl.chiffre4.Text = chiffre3d
                        End If
                        tl.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            tl.chiffre3.Text = chiffre3d
                            tl.chiffre4.Text = chiffre1g
                        Else
                            tl.chiffre3.Text = chiffre1g
                            tl.chiffre4.Text = chiffre3d
                        End If
                        tl.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        tl.chiffre5.Text = chiffre4g
                        tl.chiffre6.Text = chiffre1d
                        tl.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            tl.chiffre5.Text = chiffre4g
                            tl.chiffre6.Text = chiffre1d
                        Else
                            tl.chiffre5.Text = chiffre1d
                            tl.chiffre6.Text = chiffre4g
                        End If
                        tl.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            tl.chiffre5.Text = chiffre4g
                            tl.chiffre6.Text = chiffre1d
                        Else
                            tl.chiffre5.Text = chiffre1d
                            tl.chiffre6.Text = chiffre4g
                        End If
                        tl.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            tl.chiffre5.Text = chiffre4g
                            tl.chiffre6.Text = chiffre1d
                        Else
                            tl.chiffre5.Text = chiffre1d
                            tl.chiffre6.Text = chiffre4g
                        End If
                        tl.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    tl.chiffre3.Text = "/"
                    tl.chiffre4.Text = "/"
                    tl.resultat2.Text = "/"
                    tl.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    tl.chiffre5.Text = "/"
                    tl.chiffre6.Text = "/"
                    tl.resultat3.Text = "/"
                    tl.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    tl.total.Text = "/"
                    tl.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    tl.m1.Text = nombrechiffre & " x"
                    tl.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        tl.m3.Text = nombrechiffre & " x"
                        tl.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        tl.m5.Text = nombrechiffre & " x"
                        tl.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
            'calcul de triangle
        End If
        'division triangle 2e ligne vers le bas
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No mode snapped, so the piece is sent back to triangle51_1's position. Enabled is
            ' left untouched because no path reaching this point set it to False.
            triangle51_2.Top = triangle51_1.Top
            triangle51_2.Left = triangle51_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle counts placements and is shown in compteur. Every rejection exits
            ' earlier, so only placements that passed every colour and overlap check are counted.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
